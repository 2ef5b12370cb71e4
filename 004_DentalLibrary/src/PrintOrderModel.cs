/*
 * Holds the values for one printed order as a flat set of private fields, each reached through a
 * public property whose getter and setter only read and write that field, with no checks or
 * conversions. Dates, times, counts and the box count are kept as strings, so any formatting or
 * parsing happens in the code that fills or reads the model. The only non-null starting values are
 * the empty product list and the empty strings behind PayKind, CompanyNo and OrderNo. Every other
 * reference field is null until set, and MID reads 0. Properties can be set in any order, and a
 * second write simply replaces the first.
 */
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
        /// Backing field for MID. As an int it reads 0 until assigned, so a stored 0 cannot be told
        /// apart from a value that was never set.
        /// </summary>
        private int Mid;
        /// <summary>
        /// 订单号
        /// </summary>
        private string Orderid;
        /// <summary>
        /// 医院
        /// </summary>
        private string hospital;
        /// <summary>
        /// 医生
        /// </summary>
        private string doctor;
        /// <summary>
        /// 病人
        /// </summary>
        private string patient;
        /// <summary>
        /// 年龄
        /// </summary>
        private string patientAge;
        /// <summary>
        /// 产品数组
        /// </summary>
        private List<Product> product = new List<Product>();
        /// <summary>
        /// 接单日期
        /// </summary>
        private string acceptDate;
        /// <summary>
        /// 送货日期
        /// </summary>
        private string sendtime;
        /// <summary>
        /// 备注
        /// </summary>
        private string remark;
        /// <summary>
        /// 区别
        /// </summary>
        private string district;

        /// <summary>
        /// 送货人
        /// </summary>
        private string sendman;
        /// <summary>
        /// 盒数
        /// </summary>
        private string boxno;
        /// <summary>
        /// 客户编号
        /// </summary>
        private string customnum;
        /// <summary>
        /// 打印时间
        /// </summary>
        private string printdatetime;
        /// <summary>
        /// 操作员
        /// </summary>
        private string operators;
        /// <summary>
        /// logo图片
        /// </summary>
        private byte[] logo;

        /// <summary>
        /// 统计
        /// </summary>
        private string allCount;//统计
        /// <summary>
        /// 齿位
        /// </summary>
        private string[] toothPosSum;
        /// <summary>
        /// 订单方式
        /// </summary>
        private string dxprice;
        /// <summary>
        /// 计划送货时间
        /// </summary>
        private string planDateTime;
        /// <summary>
        /// 完成时间
        /// </summary>
        private string finishDateTime;
        /// <summary>
        /// 连体信息
        /// </summary>
        private string[] bridge;


        /// <summary>
        /// The fields from here down have no initializer, so each reads null until its property,
        /// declared after the constructor, is assigned.
        /// </summary>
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
        /// OrderId backs Orderid and is separate from OrderNo further down. Setting one does not
        /// change the other, so a reader must know which of the two the caller filled.
        /// </summary>
        public string OrderId
        {
            set { this.Orderid = value; }
            get { return this.Orderid; }
        }
        public string Hospital
        {
            set { this.hospital = value; }
            get { return this.hospital; }
        }
        public string Doctor
        {
            set { this.doctor = value; }
            get { return this.doctor; }
        }

        public string Patient
        {
            set { this.patient = value; }
            get { return this.patient; }
        }

        public string PatientAge
        {
            set { this.patientAge = value; }
            get { return this.patientAge; }
        }


        /// <summary>
        /// Each model starts with its own empty list. Assigning null here makes every later read
        /// return null.
        /// </summary>
        public List<Product> Product
        {
            set { this.product = value; }
            get { return this.product; }
        }

        /// <summary>
        /// AcceptDate, Sendtime, PrintdateTime, PlanDateTime and FinishDateTime all accept any
        /// string. The model neither parses nor validates a date, so an empty or malformed value is
        /// stored as given.
        /// </summary>
        public string AcceptDate
        {
            set { this.acceptDate = value; }
            get { return this.acceptDate; }
        }
        public string Sendtime
        {
            set { this.sendtime = value; }
            get { return this.sendtime; }
        }
        public string Remark
        {
            set { this.remark = value; }
            get { return this.remark; }
        }

        public string District
        {
            set { this.district = value; }
            get { return this.district; }
        }

        public string Sendman
        {
            set { this.sendman = value; }
            get { return this.sendman; }
        }
        /// <summary>
        /// The box count is a string, so any arithmetic on it needs a parse by the caller, and a
        /// non-numeric value is kept without complaint.
        /// </summary>
        public string BoxNo
        {
            set { this.boxno = value; }
            get { return this.boxno; }
        }
        public string CustomNum
        {
            set { this.customnum = value; }
            get { return this.customnum; }
        }
        public string PrintdateTime
        {
            set { this.printdatetime = value; }
            get { return this.printdatetime; }
        }
        public string Operators
        {
            set { this.operators = value; }
            get { return this.operators; }
        }

        /// <summary>
        /// The array reference is stored, not copied. Changing the caller's bytes afterwards
        /// changes the logo the model returns.
        /// </summary>
        public byte[] Logo
        {
            set { this.logo = value; }
            get { return this.logo; }
        }

        /// <summary>
        /// AllCount is stored as given and is not computed from the Product list. It can disagree
        /// with the list's Count unless the caller keeps the two in step.
        /// </summary>
        public string AllCount
        {
            set { this.allCount = value; }
            get { return this.allCount; }
        }

        /// <summary>
        /// Like Bridge, this is an array held by reference and starts as null until assigned.
        /// Readers must handle null.
        /// </summary>
        public string[] ToothPosSum
        {
            set { this.toothPosSum = value; }
            get { return this.toothPosSum; }
        }

        /// <summary>
        /// DXprice backs dxprice, a plain string with no numeric type or range check.
        /// </summary>
        public  string DXprice
        {
            set { this.dxprice = value; }
            get { return this.dxprice; }
        }

        public string PlanDateTime
        {
            set { this.planDateTime = value; }
            get { return this.planDateTime; }
        }

        public string FinishDateTime
        {
            set { this.finishDateTime = value; }
            get { return this.finishDateTime; }
        }

        /// <summary>
        /// Bridge and ToothPosSum are separate arrays with no enforced length relation. The model
        /// never checks that their entries line up.
        /// </summary>
        public string[] Bridge
        {
            set { this.bridge = value; }
            get { return this.bridge; }
        }

        /// <summary>
        /// _PayKind, _CompanyNo and _OrderNo start as empty strings rather than null, unlike the
        /// fields declared at the top, so reading them before assignment gives "". Assigning null
        /// still stores null.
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
        /// The constructor does no work. Every starting value comes from the field initializers,
        /// including the fresh empty product list.
        /// </summary>
        public PrintOrderModel()
        {

        }

        #region 成员属性化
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
        /// Htel reads and writes the hTel field. The property's casing differs from the field's, so
        /// a search for one name will not find the other.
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
        /// HospotalNum reads and writes the hospitalNum field, so a search for the field's name
        /// will not find this property.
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
