/*
 * Keeps a database connection string alongside one SqlConnection and one SqlCommand, which every
 * constructor creates with no arguments. Callers read the string through getConnectionString and
 * the two objects through getConnection and getCommand. Passing the string to the connection is
 * left to the caller; none of these members does it.
 */
using System;
using System.Data.SqlClient;
using System.Data.OleDb;

namespace DentalLibrary
{
    public class ConnectionInit
    {
        public string getConnectionString()
        {
            return conString;
        }
        /// <summary>
        /// Keeps its initial value when the parameterless constructor is used, because only the
        /// other constructors assign it.
        /// </summary>
        private string conString = "";

        private SqlConnection con; //数据连接
        private SqlCommand cmd; //操作命令

        /**
         * 连接数据库的初始化局部变量参数
         * @param DB 数据库有两种SqlServer和Access
         */
        public ConnectionInit(String IP,String dateBase,String userName,String passWord,String DB)
        {
            if (DB == "SqlServer")
            {
                // Joined by plain concatenation with no escaping: host H, database D, user U and
                // password P give "Server=H;uid=U;pwd=P;database=D".
                conString = "Server=" + IP + ";uid=" + userName + ";pwd=" + passWord + ";database=" + dateBase;
                con = new SqlConnection();
                cmd = new SqlCommand();
            }
            else
            {
                conString = "Server=" + IP + ";uid=" + userName + ";pwd=" + passWord + ";database=" + dateBase;
                con = new SqlConnection();
                cmd = new SqlCommand();
            }
        }
        /**
        * 连接数据库的初始化局部变量参数
        * @param conString 数据库连接字符串
        * @param DB 数据库类型两种SqlServer和Access
        */
        public ConnectionInit(String conString, String DB)
        {
            if (DB == "SqlServer")
            {
                // The supplied string is stored exactly as given, with no parsing or checking.
                this.conString = conString;
                con = new SqlConnection();
                cmd = new SqlCommand();
            }
            else
            {
                this.conString = conString;
                con = new SqlConnection();
                cmd = new SqlCommand();
            }
        }
        /**
         * 连接数据库的初始化局部变量参数
         * @param conString 数据库连接字符串
         */
        public ConnectionInit(String conString)
        {
                this.conString = conString;
                con = new SqlConnection();
                cmd = new SqlCommand();
        }

        /* 
         * 这是默认的构造函数
         * 需要在调用connection之前
         * 在ConString中设置连接字符串
         * */
        public ConnectionInit()
        {
            con = new SqlConnection();
            cmd = new SqlCommand();
        }

        /// <summary>
        /// Returns the same SqlConnection on each call, the one created by the constructor.
        /// </summary>
        public SqlConnection getConnection()
        {
            return con;
        }

        public SqlCommand getCommand()
        {
            return cmd;
        }
    }
}
