/*
 * Holds header values for a report. Its text fields are reached through Set and Get methods that
 * store and return them unchanged, alongside six DateTime fields. The constructor gives all six
 * dates the current local time, so until a caller sets them they carry the object's creation time
 * rather than any real order or goods date. The setters keep no required order, so they can be
 * called in any sequence.
 */
using System;

namespace DentalLibrary.report
{
    public class HeadStyle
    {

       
        //订单编号
        private string CustomOrderID = "";
        //客户名称
        private string CustomName = "";
        //联系方式（电话）
        private string CustomTelephone = "";
        //收货地址
        private string WorkPlace = "";
        //送货单编号
        private string SellOrderID = "";
        //区别
        private string Area = "";
        //取货地点
        private string GetGoodsWorkPlace = "";
        //结算方式
        private string JieSuanWay = "";
        //制单日期
        private DateTime MakeOrderDate;
        //开单日期
        private DateTime OpenOrderDate;
        //出货日期
        private DateTime OutputGoodsDate;
        //入库日期 
        private DateTime InputGoodsDate;

        //携带日期
        private DateTime BringGoodsDate;

        //出仓日期
        private DateTime OutputWareHouseDate;



        /// <summary>
        /// Each DateTime.Now call is made separately, so the six dates can differ by a few ticks.
        /// Code comparing them for equality should not assume they match.
        /// </summary>
        public HeadStyle()
        {
            MakeOrderDate = DateTime.Now;
            OpenOrderDate = DateTime.Now;
            OutputWareHouseDate = DateTime.Now;
            OutputGoodsDate = DateTime.Now;
            InputGoodsDate = DateTime.Now;
            BringGoodsDate = DateTime.Now;
        }


        public void SetCustomOrderID(string CustomOrderID)
        {
            this.CustomOrderID = CustomOrderID;
        }
        public string GetCustomOrderID()
        {
            return CustomOrderID;
        }
        public void SetCustomName(string CustomName)
        {
            this.CustomName = CustomName;
        }
        public string GetCustomName()
        {
            return CustomName;
        }
        public void SetCustomTelephone(string CustomTelephone)
        {
            this.CustomTelephone = CustomTelephone;
        }

        public string GetCustomTelephone()
        {
            return CustomTelephone;
        }

        public void SetWorkPlace(string WorkPlace)
        {
            this.WorkPlace = WorkPlace;
        }
        public string GetWorkPlace()
        {
            return WorkPlace;
        }


        public void SetSellOrderID(string SellOrderID)
        {
            this.SellOrderID = SellOrderID;
        }
        public string GetSellOrderID()
        {
            return SellOrderID;
        }

        public void SetArea(string Area)
        {
            this.Area = Area;
        }
        public string GetArea()
        {
            return Area;
        }
     

        public void SetJieSuanWay(string JieSuanWay)
        {
            this.JieSuanWay = JieSuanWay;
        }
        public string GetJieSuanWay()
        {
            return JieSuanWay;
        }
        /// <summary>
        /// Setting a date replaces the constructor's timestamp. There is no way to mark a date as
        /// unset, since each field is a non-nullable DateTime.
        /// </summary>
        public void SetMakeOrderDate(DateTime MakeOrderDate)
        {
            this.MakeOrderDate = MakeOrderDate;
        }
        public DateTime GetMakeOrderDate()
        {
            return MakeOrderDate;
        }
        public void SetOpenOrderDate(DateTime OpenOrderDate)
        {
            this.OpenOrderDate = OpenOrderDate;
        }
        public DateTime GetOpenOrderDate()
        {
            return OpenOrderDate;
        }
        public void SetOutputGoodsDate(DateTime OutputGoodsDate)
        {
            this.OutputGoodsDate = OutputGoodsDate;
        }
        public DateTime GetOutputGoodsDate()
        {
            return OutputGoodsDate;
        }
        public void SetInputGoodsDate(DateTime InputGoodsDate)
        {
            this.InputGoodsDate = InputGoodsDate;
        }
        public DateTime GetInputGoodsDate()
        {
            return InputGoodsDate;
        }
        public void SetBringGoodsDate(DateTime BringGoodsDate)
        {
            this.BringGoodsDate = BringGoodsDate;
        }
        public DateTime GetBringGoodsDate()
        {
            return BringGoodsDate;
        }
        public void SetOutputWareHouseDate(DateTime OutputWareHouseDate)
        {
            this.OutputWareHouseDate = OutputWareHouseDate;
        }
        public DateTime GetOutputWareHouseDate()
        {
            return OutputWareHouseDate;
        }

        /// <summary>
        /// SetGetGoodsWorkPlace writes the field GetGoodsWorkPlace, whose own name begins with Get,
        /// and GetGetGoodsWorkPlace reads it back. Its field starts as "", like the other strings.
        /// </summary>
        public void SetGetGoodsWorkPlace(string GetGoodsWorkPlace)
        {
            this.GetGoodsWorkPlace =GetGoodsWorkPlace;
        }
        public string GetGetGoodsWorkPlace()
        {
            return GetGoodsWorkPlace;
        }
    }
}
