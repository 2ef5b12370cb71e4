/*
 * Wraps each service operation in a static method that uses a fresh proxy for exactly one call.
 * Each method builds the proxy with the parameterless constructor, so the endpoint comes from
 * configuration, then makes the call, closes the proxy and returns the result. If the call or the
 * Close throws, the proxy is aborted and the same exception is rethrown, so callers see the
 * original fault or communication error. No state is shared, and one call's failure cannot leave a
 * broken channel for the next.
 */
using System.Data;

namespace CALRONOR.BradeRix.WebClient
{
    /// <summary>
    /// Has no fields and only static methods, so it needs no instance and holds nothing between
    /// calls.
    /// </summary>
    public class BradeRixWebClient
    {
        public static string UploadOrder(string userId, string password, DataSet orderDataSet)
        {
            // A new proxy per call means a new channel each time and no reuse of connections
            // across calls.
            BradeRixServiceReference.BradeRixServiceSoapClient client = new BradeRixServiceReference.BradeRixServiceSoapClient();
            try
            {
                string result = client.UploadOrder(userId, password, orderDataSet);
                // Close sits inside the try because it can itself throw, for example on a faulted
                // channel, and the catch must then still release the proxy.
                client.Close();
                return result;
            }
            catch
            {
                // Abort tears the channel down at once without the graceful close handshake, which
                // a faulted channel cannot complete.
                client.Abort();
                // A bare throw keeps the original stack trace; no failure is turned into a return
                // value.
                throw;
            }
        }

        public static string GetMsgBalance(string userId, string password)
        {
            BradeRixServiceReference.BradeRixServiceSoapClient client = new BradeRixServiceReference.BradeRixServiceSoapClient();
            try
            {
                string result = client.GetMsgBalance(userId, password);
                client.Close();
                return result;
            }
            catch
            {
                client.Abort();
                throw;
            }
        }

        public static DataSet GetOrder(string userId, string password, string billCode)
        {
            BradeRixServiceReference.BradeRixServiceSoapClient client = new BradeRixServiceReference.BradeRixServiceSoapClient();
            try
            {
                // The DataSet is returned as the service sent it, and no check is made on whether
                // it contains any tables.
                DataSet result = client.GetOrder(userId, password, billCode);
                client.Close();
                return result;
            }
            catch
            {
                client.Abort();
                throw;
            }
        }

        public static string Authentication(string userId, string password)
        {
            BradeRixServiceReference.BradeRixServiceSoapClient client = new BradeRixServiceReference.BradeRixServiceSoapClient();
            try
            {
                string result = client.Authentication(userId, password);
                client.Close();
                return result;
            }
            catch
            {
                client.Abort();
                throw;
            }
        }

        public static DataTable GetToothMaterialInfo(string userId, string password)
        {
            BradeRixServiceReference.BradeRixServiceSoapClient client = new BradeRixServiceReference.BradeRixServiceSoapClient();
            try
            {
                // The table is handed back as received; no columns are checked.
                DataTable result = client.GetToothMaterialInfo(userId, password);
                client.Close();
                return result;
            }
            catch
            {
                client.Abort();
                throw;
            }
        }

        public static string GetCustShiBieMa(string userId, string password)
        {
            BradeRixServiceReference.BradeRixServiceSoapClient client = new BradeRixServiceReference.BradeRixServiceSoapClient();
            try
            {
                // The string is passed through unchanged and is not parsed here.
                string result = client.GetCustShiBieMa(userId, password);
                client.Close();
                return result;
            }
            catch
            {
                client.Abort();
                throw;
            }
        }

        public static string GetCustCaption(string userId, string password)
        {
            BradeRixServiceReference.BradeRixServiceSoapClient client = new BradeRixServiceReference.BradeRixServiceSoapClient();
            try
            {
                // The same pattern as the other methods: one proxy, one call, Close on success and
                // Abort on any failure.
                string result = client.GetCustCaption(userId, password);
                client.Close();
                return result;
            }
            catch
            {
                client.Abort();
                throw;
            }
        }
    }
}
