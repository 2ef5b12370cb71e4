/*
 * Holds a company's details for reports: name, picture bytes, two license numbers, address,
 * telephone and a message. Each value sits behind a Set/Get pair that does no checks. The text
 * fields start as empty strings, and the picture stays null until it is set.
 */
namespace DentalLibrary.report
{
    public class CompanyInfo
    {
        /// <summary>
        /// Null until SetCompanyPicture is called, unlike the string fields, which start as "".
        /// </summary>
        private byte[] companypic;
        private string companyname = "";
        private string allowlicense = "";
        private string registerlicense = "";
        private string companyaddress = "";
        private string companytelephone = "";
        private string companymessage = "";

        public CompanyInfo()
        {

        }

        //设置公司名称
        public void SetCompanyName(string CompanyName)
        {
			// A null argument is stored as given, so after a set the getter can return null
			// despite the "" default.
			this.companyname=CompanyName;
        }

        //获得公司名称
        public string GetCompanyName()
        {
			return this.companyname;
        }

        //设置公司图片
        public void SetCompanyPicture(byte[] CompanyPic)
        {
			// Keeps the caller's array reference, so later changes to that array show through
			// GetCompanyPicture.
			this.companypic=CompanyPic;
        }

        //获得公司图片
        public byte[] GetCompanyPicture()
        {
			return this.companypic;
        }

        //设置允许许可证号
        public void SetAllowLicense(string AllowLicense)
        {
			this.allowlicense=AllowLicense;
        }

        //获得允许许可证号
        public string GetAllowLicense()
        {
			return this.allowlicense;
        }

        //设置登记许可证号
        public void SetRegisterLicense(string RegisterLicense)
        {
			this.registerlicense=RegisterLicense;
        }

        //获得登记许可证号
        public string GetRegisterLicense()
        {
			return this.registerlicense;
        }

        //设置公司地址
        public void SetCompanyAddress(string CompanyAddress)
        {
			this.companyaddress=CompanyAddress;
        }

        //获得公司地址
        public string GetCompanyAddress()
        {
			return this.companyaddress;
        }

        //设置公司电话
        public void SetCompanyTelephone(string CompanyTelephone)
        {
			this.companytelephone=CompanyTelephone;
        }

        //获得公司电话
        public string GetCompanyTelephone()
        {
			return this.companytelephone;
        }

        //设置公司信息
        public void SetCompanyMessage(string CompanyMessage)
        {
			this.companymessage=CompanyMessage;
        }

        //获得公司信息
        public string GetCompanyMessage()
        {
			return this.companymessage;
        }
    }
}
