using System.Data;

namespace CALRONOR.BradeRix.WebClient
{
    /// <summary>
    /// Static facade over the generated SOAP client; each call builds a new client from the default
    /// endpoint configuration and passes the credentials through unchanged.
    /// </summary>
    public class BradeRixWebClient
    {
        /// <summary>
        /// The returned string comes from the service as is; no result is parsed or checked here.
        /// </summary>
        public static string UploadOrder(string userId, string password, DataSet orderDataSet)
        {
            // The client is never closed or disposed here, so its channel stays open until it is
            // collected.
            BradeRixServiceReference.BradeRixServiceSoapClient client = new BradeRixServiceReference.BradeRixServiceSoapClient();
            return client.UploadOrder(userId, password, orderDataSet);
        }

        public static string GetMsgBalance(string userId, string password)
        {
            BradeRixServiceReference.BradeRixServiceSoapClient client = new BradeRixServiceReference.BradeRixServiceSoapClient();
            return client.GetMsgBalance(userId, password);
        }

        public static DataSet GetOrder(string userId, string password, string billCode)
        {
            BradeRixServiceReference.BradeRixServiceSoapClient client = new BradeRixServiceReference.BradeRixServiceSoapClient();
            return client.GetOrder(userId, password, billCode);
        }

        /// <summary>
        /// A credential failure arrives as the service's returned string or as a fault exception;
        /// nothing is caught here.
        /// </summary>
        public static string Authentication(string userId, string password)
        {
            BradeRixServiceReference.BradeRixServiceSoapClient client = new BradeRixServiceReference.BradeRixServiceSoapClient();
            return client.Authentication(userId, password);
        }

        public static DataTable GetToothMaterialInfo(string userId, string password)
        {
            BradeRixServiceReference.BradeRixServiceSoapClient client = new BradeRixServiceReference.BradeRixServiceSoapClient();
            return client.GetToothMaterialInfo(userId, password);
        }

        public static string GetCustShiBieMa(string userId, string password)
        {
            BradeRixServiceReference.BradeRixServiceSoapClient client = new BradeRixServiceReference.BradeRixServiceSoapClient();
            return client.GetCustShiBieMa(userId, password);
        }

        public static string GetCustCaption(string userId, string password)
        {
            BradeRixServiceReference.BradeRixServiceSoapClient client = new BradeRixServiceReference.BradeRixServiceSoapClient();
            return client.GetCustCaption(userId, password);
        }
    }
}
