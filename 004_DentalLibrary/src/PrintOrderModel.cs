using System.Collections.Generic;

namespace DentalLibrary
{
    /// <summary>
    /// PrintOrderModel 的摘要说明
    /// </summary>
    public class PrintOrderModel
    {
        #region 成员定义
        /// <summary>
        /// Mid, patientAge, and the fields from annex onward are per instance. Most other order
        /// fields are static and shared by every PrintOrderModel.
        /// </summary>
        private int Mid;
        /// <summary>
        /// 订单号
        /// </summary>
        private static string Orderid;
        /// <summary>
        /// 医院
        /// </summary>
        private static string hospital;
        /// <summary>
        /// 医生
        /// </summary>
        private static string doctor;
        /// <summary>
        /// 病人
        /// </summary>
        private static string patient;
        /// <summary>
        /// 年龄
        /// </summary>
        private string patientAge;
        /// <summary>
        /// 产品数组
        /// </summary>
        private static List<Product> product = new List<Product>();
        /// <summary>
        /// 接单日期
        /// </summary>
        private static string acceptDate;
        /// <summary>
        /// 送货日期
        /// </summary>
        private static string sendtime;
        /// <summary>
        /// 备注
        /// </summary>
        private static string remark;
        /// <summary>
        /// 区别
        /// </summary>
        private static string district;

        /// <summary>
        /// 送货人
        /// </summary>
        private static string sendman;
        /// <summary>
        /// 盒数
        /// </summary>
        private static string boxno;
        /// <summary>
        /// 客户编号
        /// </summary>
        private static string customnum;
        /// <summary>
        /// 打印时间
        /// </summary>
        private static string printdatetime;
        /// <summary>
        /// 操作员
        /// </summary>
        private static string operators;
        /// <summary>
        /// logo图片
        /// </summary>
        private static byte[] logo;

        /// <summary>
        /// 统计
        /// </summary>
        private static string allCount;//统计
        /// <summary>
        /// 齿位
        /// </summary>
        private static string[] toothPosSum;
        /// <summary>
        /// 订单方式
        /// </summary>
        private static string dxprice;
        /// <summary>
        /// 计划送货时间
        /// </summary>
        private static string planDateTime;
        /// <summary>
        /// 完成时间
        /// </summary>
        private static string finishDateTime;
        /// <summary>
        /// 连体信息
        /// </summary>
        private static string[] bridge;


        private string annex;
        //订单备注
        private string dRemark;
        //订单方式
        private string orderType;
        //试戴方式
        private string tryType;
        //医院地址
        private string hAddress;
        //医院电话
        private string hTel;
        //医院备注
        private string hRemark;

        //颜色描述
        private string instruction;
        //医院代码
        private string hospitalNum;
        //模腔号
        private string modleNum;

        #endregion


        #region 成员属性化
        public int MID
        {
            set { this.Mid = value; }
            get { return Mid; }
        }

        /// <summary>
        /// This property reads and writes a static field. Setting OrderId on one instance changes
        /// it for every instance, so two orders cannot be filled side by side. Build and print one
        /// order before starting the next.
        /// </summary>
        public string OrderId
        {
            set { PrintOrderModel.Orderid = value; }
            get { return PrintOrderModel.Orderid; }
        }
        public string Hospital
        {
            set { PrintOrderModel.hospital = value; }
            get { return PrintOrderModel.hospital; }
        }
        public string Doctor
        {
            set { PrintOrderModel.doctor = value; }
            get { return PrintOrderModel.doctor; }
        }

        public string Patient
        {
            set { PrintOrderModel.patient = value; }
            get { return PrintOrderModel.patient; }
        }

        /// <summary>
        /// Unlike the neighbouring patient fields, age is stored per instance.
        /// </summary>
        public string PatientAge
        {
            set { this.patientAge = value; }
            get { return this.patientAge; }
        }


        /// <summary>
        /// The list is one static instance shared by all models. Adding to Product on a new model
        /// appends to the previous order's products unless the list is cleared or replaced first.
        /// Assigning null here makes every later read return null.
        /// </summary>
        public List<Product> Product
        {
            set { PrintOrderModel.product = value; }
            get { return PrintOrderModel.product; }
        }

        public string AcceptDate
        {
            set { PrintOrderModel.acceptDate = value; }
            get { return PrintOrderModel.acceptDate; }
        }
        public string Sendtime
        {
            set { PrintOrderModel.sendtime = value; }
            get { return PrintOrderModel.sendtime; }
        }
        public string Remark
        {
            set { PrintOrderModel.remark = value; }
            get { return PrintOrderModel.remark; }
        }

        public string District
        {
            set { PrintOrderModel.district = value; }
            get { return PrintOrderModel.district; }
        }

        public string Sendman
        {
            set { PrintOrderModel.sendman = value; }
            get { return PrintOrderModel.sendman; }
        }
        public string BoxNo
        {
            set { PrintOrderModel.boxno = value; }
            get { return PrintOrderModel.boxno; }
        }
        public string CustomNum
        {
            set { PrintOrderModel.customnum = value; }
            get { return PrintOrderModel.customnum; }
        }
        public string PrintdateTime
        {
            set { PrintOrderModel.printdatetime = value; }
            get { return PrintOrderModel.printdatetime; }
        }
        public string Operators
        {
            set { PrintOrderModel.operators = value; }
            get { return PrintOrderModel.operators; }
        }

        /// <summary>
        /// The array reference is stored, not copied. Changing the caller's bytes afterwards
        /// changes the logo every model returns.
        /// </summary>
        public byte[] Logo
        {
            set { PrintOrderModel.logo = value; }
            get { return PrintOrderModel.logo; }
        }

        public string AllCount
        {
            set { PrintOrderModel.allCount = value; }
            get { return PrintOrderModel.allCount; }
        }

        /// <summary>
        /// Like Bridge, this is a static array held by reference and starts as null until assigned.
        /// Readers must handle null.
        /// </summary>
        public string[] ToothPosSum
        {
            set { PrintOrderModel.toothPosSum = value; }
            get { return PrintOrderModel.toothPosSum; }
        }

        public  string DXprice
        {
            set { PrintOrderModel.dxprice = value; }
            get { return PrintOrderModel.dxprice; }
        }

        public string PlanDateTime
        {
            set { PrintOrderModel.planDateTime = value; }
            get { return PrintOrderModel.planDateTime; }
        }

        public string FinishDateTime
        {
            set { PrintOrderModel.finishDateTime = value; }
            get { return PrintOrderModel.finishDateTime; }
        }

        public string[] Bridge
        {
            set { PrintOrderModel.bridge = value; }
            get { return PrintOrderModel.bridge; }
        }

        /// <summary>
        /// These three fields start as empty strings, unlike the other string fields, which start
        /// as null.
        /// </summary>
        private string _PayKind = "";
        public string PayKind
        {
            set { _PayKind = value; }
            get { return _PayKind; }
        }
        private string _CompanyNo = "";
        public string CompanyNo
        {
            set { _CompanyNo = value; }
            get { return _CompanyNo; }
        }
        private string _OrderNo = "";
        public string OrderNo
        {
            set { _OrderNo = value; }
            get { return _OrderNo; }
        }
        #endregion

        /// <summary>
        /// Creating a model does not reset the static fields. A new instance starts with whatever
        /// values the last order set.
        /// </summary>
        public PrintOrderModel()
        {

        }

        #region 成员属性化
        /// <summary>
        /// The properties in this region are per instance and start as null.
        /// </summary>
        public string Annex
        {
            set { this.annex = value; }
            get { return this.annex; }
        }

        public string DRemark
        {
            set { this.dRemark = value; }
            get { return this.dRemark; }
        }
        public string  OrderType
        {
            set { this.orderType = value; }
            get { return this.orderType; }
        }

        public string TryType
        {
            set { this.tryType = value; }
            get { return this.tryType; }
        }
        public string  HAddress
        {
            set { this.hAddress = value; }
            get { return this.hAddress; }
        }
        /// <summary>
        /// Exposed as Htel, not HTel; callers must match this casing.
        /// </summary>
        public string  Htel
        {
            set { this.hTel = value; }
            get { return this.hTel; }
        }
        public string  HRemark
        {
            set { this.hRemark = value; }
            get { return this.hRemark; }
        }

        public string  Instruction
        {
            set { this.instruction = value; }
            get { return this.instruction; }
        }
        /// <summary>
        /// Property name spelling differs from the field hospitalNum; callers must use HospotalNum.
        /// </summary>
        public string  HospotalNum
        {
            set { this.hospitalNum = value; }
            get { return this.hospitalNum; }
        }
        public string ModleNum
        {
            set { this.modleNum = value; }
            get { return this.modleNum; }
        }
        #endregion
    }
}
