/*
 * Holds footer values for a report as private fields with paired Set and Get methods that only
 * store and return them. Strings start as empty strings, and Sum and GoodsNum start at 0. RiQi is
 * stamped with DateTime.Now when the object is created, so a footer whose date is never set shows
 * its construction time. Money and UpperSum are strings and Sum is a double. None is derived from
 * another, so the caller must keep them consistent.
 */
using System;

namespace DentalLibrary.report
{
    public class FootStyle
    {
        private string MakeOrderName = "";				//制单人名称
        private string SellerName = "";				    //销售人员名称
        private string UpperSum = "";					    //大写总金额
        /// <summary>
        /// Sum is a double, so fractional totals are kept. It is separate from GoodsNum, the int
        /// count below, and neither is computed from the other.
        /// </summary>
        private double Sum;						    //数量和

        private int GoodsNum;                       //件数

        private string GetGoodsName = "";				//收货人名称
        private string MainGetGoodsName = "";		    //主收货名称
        private string BringGoodsName = "";			    //携带姓名
        private string OpereatorName = "";              //操作员名称
        /// <summary>
        /// DateTime.Now is local time and is read once per instance, at construction. Two footers
        /// created moments apart therefore get different stamps.
        /// </summary>
        private DateTime RiQi = DateTime.Now;           //日期
        private string Note = "";						//备注
        private string CheckName = "";				    //复核人
        /// <summary>
        /// Money is text, so it holds whatever formatting the caller chose and is never checked
        /// against Sum.
        /// </summary>
        private string Money = "";						//总价




        private string ZhiJian = "";                    //质检员
        private string DoctorName = "";                 //开单医生



        /// <summary>
        /// Empty constructor. All starting values come from the field initializers above.
        /// </summary>
        public FootStyle()
        {
        }

        public void SetMakeOrderName(string MakeOrderName)
        {
            this.MakeOrderName = MakeOrderName;
        }
        public string GetMakeOrderName()
        {
            return MakeOrderName;
        }
        public void SetSellerName(string SellerName)
        {
            this.SellerName = SellerName;
        }
        public string GetSellerName()
        {
            return SellerName;
        }
        public void SetUpperSum(string UpperSum)
        {
            this.UpperSum = UpperSum;
        }
        public string GetUpperSum()
        {
            return UpperSum;
        }
        /// <summary>
        /// SetSum does not update UpperSum or Money. Their text forms must be set separately with
        /// SetUpperSum and SetMoney.
        /// </summary>
        public void SetSum(double Sum)
        {
            this.Sum = Sum;
        }
        public double GetSum()
        {
            return Sum;
        }
        public void SetGetGoodsName(string GetGoodsName)
        {
            this.GetGoodsName = GetGoodsName;
        }
        public string GetGetGoodsName()
        {
            return GetGoodsName;
        }
        public void SetMainGetGoodsName(string MainGetGoodsName)
        {
            this.MainGetGoodsName = MainGetGoodsName;
        }
        public string GetMainGetGoodsName()
        {
            return MainGetGoodsName;
        }
        public void SetBringGoodsName(string BringGoodsName)
        {
            this.BringGoodsName = BringGoodsName;
        }
        public string GetBringGoodsName()
        {
            return BringGoodsName;
        }
        public void SetOpereatorName(string OpereatorName)
        {
            this.OpereatorName = OpereatorName;
        }
        public string GetOpereatorName()
        {
            return OpereatorName;
        }
        public void SetRiQi(DateTime RiQi)
        {
            this.RiQi = RiQi;
        }
        public DateTime GetRiQi()
        {
            return RiQi;
        }
        public void SetNote(string Note)
        {
            this.Note = Note;
        }
        public string GetNote()
        {
            return Note;
        }
        public void SetCheckName(string CheckName)
        {
            this.CheckName = CheckName;
        }
        public string GetCheckName()
        {
            return CheckName;
        }
        public void SetMoney(string Money)
        {
            this.Money = Money;
        }
        public string GetMoney()
        {
            return Money;
        }

        public void SetGoodsNum(int GoodsNum)
        {
            this.GoodsNum = GoodsNum;
        }
        public int GetGoodsNum()
        {
            return GoodsNum;
        }

        public void SetZhiJian(string ZhiJian)
        {
            this.ZhiJian = ZhiJian;
        }
        public string GetZhiJian()
        {
            return ZhiJian;
        }
        public void SetDoctorName(string DoctorName)
        {
            this.DoctorName = DoctorName;
        }
        public string GetDoctorName()
        {
            return DoctorName;
        }
    }
}
