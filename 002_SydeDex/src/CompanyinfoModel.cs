/*
 * Holds one set of company details as plain strings. Each value sits in a private per-instance
 * field behind a public property that does no checking or conversion. Values go in and come out
 * exactly as given, so null and empty strings pass through unchanged. A new instance starts with
 * every field null. Several properties expose a field under a different name, so code that touches
 * the fields must follow the pairings shown here.
 */
namespace SydeDex
{
    public class CompanyinfoModel
    {
        private string companyName;
        public string CompanyName
        {
            set
            {
                companyName = value;
            }
            get
            {
                return companyName;
            }
        }
        private string companyAddress;
        public string CompanyAddress
        {
            set
            {
                companyAddress = value;
            }
            get
            {
                return companyAddress;
            }
        }
        private string companyPhone;
        public string CompanyPhone
        {
            set
            {
                companyPhone = value;
            }
            get
            {
                return companyPhone;
            }
        }
        private string companyFax;
        public string CompanyFax
        {
            set
            {
                companyFax = value;
            }
            get
            {
                return companyFax;
            }
        }
        /// <summary>
        /// GongShangnum, ShengChannum and YiLiaonum read and write GSnum, SCnum and YLnum in that
        /// order, and callers only ever see the property names.
        /// </summary>
        private string GSnum;
        public string GongShangnum
        {
            set
            {
                GSnum = value;
            }
            get
            {
                return GSnum;
            }
        }
        private string SCnum;
        public string ShengChannum
        {
            set
            {
                SCnum = value;
            }
            get
            {
                return SCnum;
            }
        }
        private string YLnum;
        public string YiLiaonum
        {
            set
            {
                YLnum = value;
            }
            get
            {
                return YLnum;
            }
        }
        /// <summary>
        /// URL is backed by the field named Website.
        /// </summary>
        private string Website;
        public string URL
        {
            set
            {
                Website = value;
            }
            get
            {
                return Website;
            }
        }
        private string XCkouhao;
        public string XuanChuankouhao
        {
            set
            {
                XCkouhao = value;
            }
            get
            {
                return XCkouhao;
            }
        }
    }
}
