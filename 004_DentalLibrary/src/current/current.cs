/*
 * Keeps the column-visibility settings for the order search and order export views in config.xml,
 * and runs the order updates and lookups behind a right-click menu against the mechanic table.
 * Settings is all static: each setter writes one element through ConfigXml, and each getter reads
 * it back. A getter falls back to "1,2,3" when the read fails, when an entry is not a number, or
 * when a listed index is past the end of OrderColumns.columnAll. RightButtonMenu takes its
 * connection and command from a ConnectionInit once and reuses them. Each of its methods opens the
 * connection, sets the command text and parameters, runs the command and closes the connection in
 * finally, so one instance handles one call at a time. Failures go to CurrentException helpers,
 * and the update methods return true only when the statement ran without an exception.
 */
using System;
using System.Collections;
using System.Data;
using System.Data.SqlClient;
using System.Windows.Forms;
using DentalLibrary.currentException;
using DentalLibrary.order;

namespace DentalLibrary.current
{
    /// <summary>
    /// Holds no state: every call builds a new ConfigXml over config.xml, so nothing is cached
    /// between calls.
    /// </summary>
    public class Settings
    {
        /// <summary>
        /// Nothing to set up; callers use the static methods.
        /// </summary>
        public Settings()
        {
            
        }

        /// <summary>
        /// Passes the comma-separated column indexes unchecked to ConfigXml under
        /// OrderSearch/visableColumns; they are validated only when read back by
        /// getOrderSearchSettings.
        /// </summary>
        public static void setOrderSearchSettings(string visableColumns)
        {
            try
            {
                ConfigXml xml = new ConfigXml("config.xml");
                xml.saveXmlElement("OrderSearch", "visableColumns", visableColumns);
            }
            catch (Exception ex)
            {
                // Any failure, including a missing config.xml, goes to CurrentException.
                CurrentException.throwCurrentException(ex);
            }
        }

        /// <summary>
        /// Same as setOrderSearchSettings but under the OrderExport element, so search and export
        /// keep separate column lists.
        /// </summary>
        public static void setOrderExportSettings(string visableColumns)
        {
            try
            {
                ConfigXml xml = new ConfigXml("config.xml");
                xml.saveXmlElement("OrderExport", "visableColumns", visableColumns);
            }
            catch (Exception ex)
            {
                CurrentException.throwCurrentException(ex);
            }
        }

        /// <summary>
        /// Returns the search column list as a comma-separated index string. Example with columnAll
        /// of length 10, so maxIndex is 9: a stored "1,4,12" fails on 12 &gt; 9 and yields "1,2,3",
        /// while "1,4,9" is returned unchanged.
        /// </summary>
        public static string getOrderSearchSettings()
        {
            string result = "";
            try
            {
                ConfigXml xml = new ConfigXml("config.xml");
                result = xml.getXmlElement("OrderSearch", "visableColumns");
            }
            catch (Exception ex)
            {
                // The default is set before the CurrentException call so that, if that helper
                // returns, the check below still runs on a usable value.
                result = "1,2,3";
                CurrentException.throwsFileNotFoundException("找不到配置文件！", ex);
            }

            try
            {
                // An empty or non-numeric entry makes Int32.Parse throw and lands in the catch
                // below; for example "" splits into one empty element.
                string[] strArr = result.Split(',');
                int maxIndex = OrderColumns.columnAll.Length - 1;
                for (int i = 0; i < strArr.Length; i++)
                {
                    // Only the upper bound is checked, so negative indexes pass. The loop keeps
                    // going after a reset, but strArr was split from the old string, so later
                    // entries can only set the same default again.
                    if (Int32.Parse(strArr[i]) > maxIndex)
                    {
                        result = "1,2,3";
                    }
                }
            }
            catch(Exception ex)
            {
                // The message box comes before the reset, and the caller gets the default instead
                // of an exception.
                System.Windows.Forms.MessageBox.Show("设置错误，将使用默认设置！");
                result = "1,2,3";
            }
            return result;
        }

        /// <summary>
        /// Mirror of getOrderSearchSettings for the OrderExport element, with the same "1,2,3"
        /// fallback and the same index check against OrderColumns.columnAll.
        /// </summary>
        public static string getOrderExportSettings()
        {
            string result = "";
            try
            {
                ConfigXml xml = new ConfigXml("config.xml");
                result = xml.getXmlElement("OrderExport", "visableColumns");
            }
            catch (Exception ex)
            {
                result = "1,2,3";
                CurrentException.throwsFileNotFoundException("找不到配置文件！", ex);
            }

            try
            {
                string[] strArr = result.Split(',');
                int maxIndex = OrderColumns.columnAll.Length - 1;
                for (int i = 0; i < strArr.Length; i++)
                {
                    if (Int32.Parse(strArr[i]) > maxIndex)
                    {
                        result = "1,2,3";
                    }
                }
            }
            catch(Exception ex)
            {
                System.Windows.Forms.MessageBox.Show("设置错误，将使用默认设置！");
                result = "1,2,3";
            }
            return result;
        }
       
    }
    
    /// <summary>
    /// Runs the right-click order actions on the mechanic table and its detail tables: bulk updates
    /// and deletes by id list, single-order state toggles, a visibility bit string for the menu,
    /// and two single-value lookups.
    /// </summary>
    public class RightButtonMenu
    {
        /// <summary>
        /// Every method shares this connection, command and reader. The methods that set parameters
        /// clear them before and after use, so one call's values do not reach the next.
        /// </summary>
        private SqlConnection con;
        private SqlCommand cmd;
        private SqlDataReader rd;        //数据库行索引
        /// <summary>
        /// Takes the connection and command from connInit and sets the connection string. Nothing
        /// is opened here, because each method opens and closes the connection itself.
        /// </summary>
        public RightButtonMenu(ConnectionInit connInit)
        {
            try
            {
                con = connInit.getConnection();
                con.ConnectionString = connInit.getConnectionString();
                cmd = connInit.getCommand();
            }
            catch (Exception ex)
            {
                CurrentException.throwsCanNotCreateConnectionException(ex);
            }
        }


        /// <summary>
        /// Builds the quoted list placed inside an SQL IN (...). Each element becomes a string with
        /// its single quotes doubled, and the elements are joined with commas. Every comma then
        /// becomes "', '" and the whole is wrapped in quotes. Example: [3, 7] gives "3,7," then
        /// "3,7" then "'3', '7'". A comma inside an element also becomes a separator. An empty list
        /// returns an empty string.
        /// </summary>
        public static String arrToSqlString(ArrayList arr)
        {
            string strArr = "";
            if (arr.Count > 0)
            {
                for (int i = 0; i < arr.Count; i++)
                {
                    strArr += Convert.ToString(arr[i]).Replace("'", "''") + ",";
                }
                // Substring drops the trailing comma left by the loop before the commas are
                // replaced.
                strArr = "'" + strArr.Substring(0, strArr.Length - 1).Replace(",", "', '")+"'";
            }
            return strArr;
        }


        /*************
         * true代表分配成功
         * false代表分配失败
         * ***************/

        //分配订单（订单是否为私人订单）
        public bool setOrderIsPersonalOrNot(ArrayList orderIdArr, bool isPersonal)
        {
            // Returns true once the UPDATE ran. Any exception goes to CurrentException, and false
            // is returned only if that helper returns. With an empty id list the IN clause is
            // empty, and the statement fails into the catch.
            try
            {
                // The flag is inverted: isPersonal true writes 0 and false writes 1. This matches
                // menuItemVisableState, which offers the personal option only when ispersonal is
                // '1'.
                string strIsPersonal = "1";
                if (isPersonal)
                {
                    strIsPersonal = "0";
                }

                con.Open();
                // The ids come in through arrToSqlString, and strIsPersonal only ever holds "0" or
                // "1"; this statement binds no parameters.
                string strSql = "UPDATE mechanic SET ispersonal = " + strIsPersonal + " WHERE id IN ("+arrToSqlString(orderIdArr)+") ";
                cmd.CommandText = strSql;
                cmd.Connection = con;
                cmd.ExecuteNonQuery();

                return true;
            }
            catch (Exception ex)
            {
                CurrentException.throwsUpdateException(ex);
                return false;
            }
            finally
            {
                if (con.State == ConnectionState.Open)
                {
                    // Closing in finally runs on both the success and the failure path, so the
                    // shared connection is closed before the next call opens it.
                    con.Close();
                }
            }
        }

        /*************
        * true代表设置成功
        * false代表设置失败
        * ***************/
        public bool setFinanceOnLastOrNextMonth(ArrayList orderIdArr, int state)
        {
            
            try
            {
                // Any state below zero moves the date one month back, and zero or any positive
                // value moves it one month forward. The size of state is ignored.
                int val = 1;
                if (state < 0)
                {
                    val = -1;
                }
                con.Open();
                // The self-join on the same id supplies the current countdate. A null countdate is
                // replaced by GETDATE() before the shift, so it becomes today plus or minus one
                // month.
                string strSql = "UPDATE e1 SET e1.countdate = DATEADD(MM, @financeState, ISNULL(e2.countdate, GETDATE())) FROM mechanic e1 LEFT JOIN mechanic e2 ON e2.id = e1.id WHERE e1.id IN (" + arrToSqlString(orderIdArr) + ") ";
                cmd.CommandText = strSql;
                // Clearing before and after keeps @financeState from staying on the shared
                // command.
                cmd.Parameters.Clear();
                cmd.Parameters.Add("@financeState", SqlDbType.Int, 4);
                cmd.Parameters["@financeState"].Value = val;
                cmd.Connection = con;
                cmd.ExecuteNonQuery();
                cmd.Parameters.Clear();
                return true;
            }
            catch (Exception ex)
            {
                CurrentException.throwsUpdateException(ex);
                return false;
            }
            finally
            {
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
            }
        }

        /*************
        * true代表设置成功
        * false代表设置失败
        * ***************/
        public bool setOrderFinishedOrNot(string orderId, bool isSetFinish)
        {
            try
            {
                con.Open();
                // @finishDate is declared but set only in the finishing branch, so unfinishing
                // writes NULL to finishdate.
                string strSql = "DECLARE @val1 int, @val2 int, @finishDate datetime;";
                if (isSetFinish)
                {
                    strSql += "SET @val1 = 5; SET @val2 = 1; SET @finishDate = GETDATE();";
                }
                else
                {
                    strSql += "SET @val1 = 4; SET @val2 = 0; ";
                }
                // The CASE keeps two bands of values. Values of 4 and above move between 4 and 5,
                // and lower values move between 0 and 1. Finishing turns 4 into 5 and 0 into 1;
                // unfinishing turns 5 into 4 and 1 into 0. A value of 6 also becomes 5 or 4.
                strSql += "UPDATE mechanic SET finished = CASE WHEN finished >= 4 THEN @val1 ELSE @val2 END, " +
                    "    finishdate = @finishDate WHERE id = @orderId ";
                cmd.CommandText = strSql;
                cmd.Parameters.Clear();
                // A null orderId is sent as an empty string rather than as DBNull.
                cmd.Parameters.AddWithValue("@orderId", orderId ?? "");
                cmd.Connection = con;
                cmd.ExecuteNonQuery();
                cmd.Parameters.Clear();

                return true;
            }
            catch (Exception ex)
            {
                CurrentException.throwsUpdateException(ex);
                return false;
            }
            finally
            {
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
            }
        }



        public bool setOrderCancelOrNot(string orderId, bool isSetCancel)
        {
            try
            {
                con.Open();
                string strSql = "DECLARE @val int, @canceltime datetime;";
                if (isSetCancel)
                {
                    strSql += "SET @val = 1; SET @canceltime = GETDATE();";
                }
                else
                {
                    strSql += "SET @val = 0; ";
                }
                strSql += "UPDATE mechanic SET isCancel = @val, " +
                    "    canceltime = @canceltime WHERE id = @orderId ";
                cmd.CommandText = strSql;
                cmd.Parameters.Clear();
                cmd.Parameters.AddWithValue("@orderId", orderId ?? "");
                cmd.Connection = con;
                cmd.ExecuteNonQuery();
                cmd.Parameters.Clear();

                return true;
            }
            catch (Exception ex)
            {
                CurrentException.throwsUpdateException(ex);
                return false;
            }
            finally
            {
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
            }
        }


        /********************
        * true代表成功
        * false代表失败
        * ********************/
        public bool deleteOrderInfo(ArrayList orderIdArr)
        {
            // Deletes the orders and their detail rows in one batch, deepest rows first. It
            // removes the mddetail rows reached through mdetail or directly by mid, then the
            // mdetail rows, then the mechanic rows, so no detail row is left pointing at a removed
            // order.
            try
            {
                con.Open();
                // The id list is built again by arrToSqlString for each of the three statements.
                string strSql = "DELETE dd FROM mechanic e LEFT JOIN mdetail d ON d.mid = e.id, mddetail dd WHERE (dd.mdid = d.id OR dd.mid = e.id) AND e.id IN (" + arrToSqlString(orderIdArr) + ");" +
                                "DELETE d FROM mechanic e, mdetail d WHERE d.mid = e.id AND e.id IN (" + arrToSqlString(orderIdArr) + ");" +
                                "DELETE FROM mechanic WHERE id IN (" + arrToSqlString(orderIdArr) + ");";
                cmd.CommandText = strSql;
                cmd.Connection = con;
                cmd.ExecuteNonQuery();

                return true;
            }
            catch (Exception ex)
            {
                CurrentException.throwsUpdateException(ex);
                return false;
            }
            finally
            {
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
            }
        }



        /************
        * 返回右键菜单可见性
        * **************/
        public string menuItemVisableState(string orderId)
        {
            // Returns nine flag characters in this order: personal, company, next-month finance,
            // last-month finance, finish, undo finish, cancel, undo cancel, delete. The all-ones
            // default is returned if the query throws. When the id matches no row, the variables
            // stay NULL, the concatenation is NULL, and the returned string is empty.
            string result = "111111111";
            try
            {
                con.Open();
                // Each complementary flag is built with ~ on a BIT. Example: ispersonal '1',
                // finished '5' and iscancel '0' give 1,0,1,1,0,1,1,0,1, which is returned as
                // "101101101".
                string strSql = "DECLARE \r\n" +
                    "@isShowPersonal BIT,   --私人\r\n" +
                    "@isShowCompany BIT,    --单位\r\n" +
                    "@isShowFinanceNext BIT,--下月结算\r\n" +
                    "@isShowFinanceLast BIT,--上月结算\r\n" +
                    "@isShowFinish BIT,     --发货\r\n" +
                    "@isShowUnFinish BIT,   --取消交货\r\n" +
                    "@isShowCancel BIT,     --退货\r\n" +
                    "@isShowUnCancel BIT,   --取消退货\r\n" +
                    "@isShowDelete BIT;     --删除\r\n" +
                    "--!Warning 这里ispersonal = 0 代表私人\r\n" +
                    "SELECT \r\n" +
                    "    @isShowPersonal = CASE WHEN ispersonal = '1' THEN 1 ELSE 0 END,\r\n" +
                    "    @isShowCompany = ~@isShowPersonal,\r\n" +
                    "    @isShowFinanceNext = 1,\r\n" +
                    "    @isShowFinanceLast = 1,\r\n" +
                    "    @isShowFinish = CASE WHEN finished = '1' OR finished = '5' THEN 0 ELSE 1 END,\r\n" +
                    "    @isShowUnFinish = ~@isShowFinish,\r\n" +
                    "    @isShowCancel = CASE WHEN iscancel = '1' THEN 0 ELSE 1 END,\r\n" +
                    "    @isShowUnCancel = ~@isShowCancel,\r\n" +
                    "    @isShowDelete = 1\r\n" +
                    "FROM mechanic \r\n" +
                    "WHERE id = @orderId;\r\n" +
                    "SELECT CAST(@isShowPersonal AS VARCHAR) + \r\n" +
                    "    CAST(@isShowCompany AS VARCHAR) + \r\n" +
                    "    CAST(@isShowFinanceNext AS VARCHAR)+ \r\n" +
                    "    CAST(@isShowFinanceLast AS VARCHAR) + \r\n" +
                    "    CAST(@isShowFinish AS VARCHAR) + \r\n" +
                    "    CAST(@isShowUnFinish AS VARCHAR) + \r\n" +
                    "    CAST(@isShowCancel AS VARCHAR) + \r\n" +
                    "    CAST(@isShowUnCancel AS VARCHAR) + \r\n" +
                    "    CAST(@isShowDelete AS VARCHAR)";
                cmd.CommandText = strSql;
                cmd.Parameters.Clear();
                cmd.Parameters.AddWithValue("@orderId", orderId ?? "");
                cmd.Connection = con;

                // The first statement only assigns variables, so the single row read here comes
                // from the final SELECT.
                rd = cmd.ExecuteReader();
                cmd.Parameters.Clear();
                if (rd.Read())
                {
                    result = rd[0].ToString();
                }
            }
            catch (Exception ex)
            {
                CurrentException.throwsSelectException(ex);

            }
            finally
            {
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
            }
            return result;
        }


        /************
        * 返回单个订单号
        * 
        * **************/
        public string getOrderNoById(string orderId)
        {
            // Returns factureno for the order, or an empty string when no row matches or the query
            // throws.
            string result = "";
            try
            {
                con.Open();
                string strSql = "SELECT factureno FROM mechanic WHERE id = @orderId";
                cmd.CommandText = strSql;
                cmd.Parameters.Clear();
                cmd.Parameters.AddWithValue("@orderId", orderId ?? "");
                cmd.Connection = con;

                rd = cmd.ExecuteReader();
                cmd.Parameters.Clear();
                if (rd.Read())
                {
                    result = rd[0].ToString();
                }
            }
            catch (Exception ex)
            {
                CurrentException.throwsSelectException(ex);

            }
            finally
            {
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
            }
            return result;
        }


        /************
        * 返回医院名称
        *  orderId - 订单号
        * **************/
        public string getHospitalNameByOrderId(string orderId)
        {
            // Returns hname for the order, or an empty string when no row matches or the query
            // throws.
            string result = "";
            try
            {
                con.Open();
                string strSql = "SELECT hname FROM mechanic WHERE id = @orderId";
                cmd.CommandText = strSql;
                cmd.Parameters.Clear();
                cmd.Parameters.AddWithValue("@orderId", orderId ?? "");
                cmd.Connection = con;

                rd = cmd.ExecuteReader();
                cmd.Parameters.Clear();
                if (rd.Read())
                {
                    result = rd[0].ToString();
                }
            }
            catch (Exception ex)
            {
                CurrentException.throwsSelectException(ex);

            }
            finally
            {
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
            }
            return result;
        }
    }
}
