using System.Data;
using System.Data.SqlClient;

namespace SQLServer
{
    /// <summary>
    /// Runs a command on a connection of its own; OrderDB sets the connection string first.
    /// </summary>
    public class SqlHelper
    {
        public static string CONN_STRING_NON_DTC_COMMUNITY = "";

        /// <summary>
        /// Closing the returned reader closes the connection opened for it.
        /// </summary>
        public static SqlDataReader ExecuteReader(string connString, CommandType cmdType, string cmdText, params SqlParameter[] parms)
        {
            SqlConnection conn = new SqlConnection(connString);
            try
            {
                SqlCommand cmd = new SqlCommand(cmdText, conn);
                cmd.CommandType = cmdType;
                if (parms != null)
                    cmd.Parameters.AddRange(parms);
                conn.Open();
                return cmd.ExecuteReader(CommandBehavior.CloseConnection);
            }
            catch
            {
                conn.Close();
                throw;
            }
        }
    }
}
