/*
 * Gives the library one static SQL Server connection, MY_con, plus instance helpers that open it,
 * run a command or query, and close it again. getcon re-reads the connection string from
 * regedit.xml on every call and replaces MY_con with a freshly opened connection. Each helper
 * therefore starts with getcon, and most finish with con_close on that same shared object.
 * gettable leaves the connection open for its reader, and its callers here (GetFirst, cmbAdd)
 * close the reader and then the connection. SelectCmd and GetDs fill the shared static DataSet ds
 * table by table, while getDataSet and getDt return new objects.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Data.SqlClient;
using System.Data;
using System.Windows.Forms;
using SydeDex;

namespace DentalLibrary
{
    public class ClassSQL
    {
        
        /// <summary>
        /// Default connection string. getcon overwrites it on every call with the value read from
        /// the XML file, so this text only applies if it is read before any getcon.
        /// </summary>
        public static string M_str_sqlcon = "server=.;database=printdata;uid=sa;pwd=your_password;";

        /// <summary>
        /// Shared by all instances and static callers. Each getcon replaces it, so con_close acts
        /// on the most recently opened connection.
        /// </summary>
        public static SqlConnection MY_con;

        /// <summary>
        /// Ends with "mbID=" so callers append the ID to form the full query.
        /// </summary>
        public static string select_v_mb = "select * from v_mb where mbID=";
        public static string select_xm = "select * from tb_xm where lxid='1'";
        public static string select_zt = "select * from tb_zt";
        public static string select_plys = "select * from tb_plys ";
        public static string select_paper = "select * from tb_paper";
        public static string select_xmys = "select * from tb_xmys";
        /// <summary>
        /// Shared target of SelectCmd and GetDs; nothing here assigns it, so it must be set before
        /// those run. getDataSet declares its own local ds and leaves this one untouched.
        /// </summary>
        public static DataSet ds;

        //连接数据库
        public static SqlConnection getcon()
        {
            // Calls xmlWAndR with the path of regedit.xml beside the executable and then takes the
            // static XMLRead.SQLconn_str, so the connection string is fetched again on every call
            // rather than cached.
            XMLRead xr = new XMLRead();
            xr.xmlWAndR(Application.StartupPath + "/regedit.xml");
            M_str_sqlcon = XMLRead.SQLconn_str;
            MY_con = new SqlConnection(M_str_sqlcon);
            MY_con.Open();
            return MY_con;
        }
        /// <summary>
        /// 打开数据库
        /// </summary>
        public void con_open()
        {
            // Opens and at once closes, which checks that the configured connection string works
            // without keeping the connection.
            getcon();
            con_close();
        }

        /// <summary>
       /// 关闭数据库
       /// </summary>
        public void con_close()
        {
            // Requires getcon to have run at least once, because MY_con is read without a null
            // check. A connection not in the Open state is left as it is.
            if(MY_con.State==ConnectionState.Open)
            {
                MY_con.Close();
                MY_con.Dispose();
            }
          
        }

        //返回SQLDataReader对象
        public SqlDataReader gettable(string SQLstr)
        {
            // The connection stays open after return because the reader needs it. The caller must
            // close the reader and then call con_close, as GetFirst and cmbAdd do.
            getcon();
            SqlCommand MY_com = MY_con.CreateCommand();
            MY_com.CommandText = SQLstr;
            return MY_com.ExecuteReader();

        }

        public void getsqlcom(string SQLstr)
        {
            getcon();
            SqlCommand MY_com = new SqlCommand(SQLstr, MY_con);
            MY_com.ExecuteNonQuery();
            MY_com.Dispose();
            con_close();

        }

        /// <summary>
        /// Fills a new DataSet under the given table name, so a caller can later look the table up
        /// by that name.
        /// </summary>
        public DataSet getDataSet(string SQLstr, string tableName)
        {
            getcon();
            SqlDataAdapter scmd = new SqlDataAdapter(SQLstr, MY_con);
            DataSet ds = new DataSet();
            scmd.Fill(ds, tableName);
            con_close();
            return ds;
        }

        public DataTable getDt(string sqlstr)
        {
            getcon();
            SqlDataAdapter msda = new SqlDataAdapter(sqlstr, MY_con);
            DataTable dt = new DataTable();
            msda.Fill(dt);
            con_close();
            return dt;
        }

        /// <summary>
        /// Returns the first column of the first row as a string, or "" when the query has no rows;
        /// a DBNull value also converts to "".
        /// </summary>
        public string GetFirst(String sql)
        {
            string str = "";
            SqlDataReader scom = gettable(sql);
            if (scom.HasRows)
            {
                scom.Read();
                str =Convert.ToString(scom[0]);
            }
            scom.Close();
            scom.Dispose();
            con_close();
            return str;
        }

        /// <summary>
        /// 获取指定的列组成以逗号分隔的字符串
        /// </summary>
        /// <param name="sql">sql语句</param>
        /// <param name="Kind">类别：1：数字</param>
        /// <returns></returns>
        public string GetFirst(String sql,int Kind)
        {
            string str = "";
            int i = 0;

            // Joins the first column of every row with commas; e.g. rows 3 and 7 give "3,7".
            // Because the first-item test is str=="", an empty first value followed by 5 gives
            // "5". With Kind 1 and no rows the result is "0" instead of "".
            DataTable dt = getDt(sql);
            for (i = 0; i < dt.Rows.Count; i++)
            {
                if(str=="")
                {
                    str += Convert.ToString(dt.Rows[i][0]);
                
                }
                else
                {
                    str =str+ "," +Convert.ToString(dt.Rows[i][0]);
                }
            }
            if(Kind==1 && str=="")
            {
                str = "0";
            }
            return str;
        }

        /// <summary>
        /// 根据修复体获得代码段
        /// </summary>
        /// <param name="MID"></param>
        /// <param name="strToothKind">修复体问组合</param>
        /// <returns></returns>
        public string GetSumPos(int MID,string strToothKind)
        {
            string str = "";
            int i = 0;
            string str1 = "";
            string sqlstr="";
            DataTable dt ;
            SqlCommand cmd = new SqlCommand();
            // Each kind becomes its own parameter @kind0, @kind1 and so on, and the same parameter
            // list serves both halves of the union, so kind values never enter the SQL text. An
            // empty or blank list returns "" before any connection is opened.
            List<string> kinds = SplitToothKinds(strToothKind);
            if (kinds.Count == 0)
                return str;
            string inList = "";
            for (i = 0; i < kinds.Count; i++)
            {
                string pname = "@kind" + i;
                cmd.Parameters.AddWithValue(pname, kinds[i]);
                inList = inList == "" ? pname : inList + "," + pname;
            }
            sqlstr = " Select ToothKind, TPosition from mdetail where MID =" + MID + " and ToothKind in(" + inList + ") ";
            // The second select supplies ProName and Start in the positions of ToothKind and
            // TPosition. The union takes its column names from the first select, so the loop below
            // reads both halves by those names, and order by sorts the combined rows by kind, then
            // position.
            sqlstr = sqlstr+ " Union all select ProName,Start from BridgeAndLost where MID ='" + MID + "' and Kind=1 and ProName in("+inList+") order by toothkind ,TPosition ";
            getcon();
            cmd.Connection = MY_con;
            cmd.CommandText = sqlstr;
            SqlDataAdapter msda = new SqlDataAdapter(cmd);
            dt = new DataTable();
            msda.Fill(dt);
            con_close();
            // Builds a comma list of positions. The first row of each new ToothKind is added only
            // if its text is not already found anywhere in the list, using a substring search,
            // while later rows of the same kind are always added. E.g. rows (A,11), (A,12),
            // (B,12), (B,13) give "11", then "11,12", then B's 12 is skipped, then "11,12,13".
            for (i = 0; i < dt.Rows.Count; i++)
            {
                if (str1 != dt.Rows[i]["ToothKind"].ToString())
                {
                    if (str.IndexOf(dt.Rows[i]["TPosition"].ToString()) < 0)
                    {
                        if (str == "")
                        {
                            str += dt.Rows[i]["TPosition"].ToString();

                        }
                        else
                        {
                            str = str + "," + dt.Rows[i]["TPosition"].ToString();
                        }
                    }
                }
                else
                {
                    if (str == "")
                    {
                        str += dt.Rows[i]["TPosition"].ToString();

                    }
                    else
                    {
                        str = str + "," + dt.Rows[i]["TPosition"].ToString();
                    }
                }
                str1 = dt.Rows[i]["ToothKind"].ToString();
                
            }
            return str;
        }

        /// <summary>
        /// Splits a comma list where single quotes may wrap items. Commas inside quotes don't
        /// split, quote marks are dropped, a doubled quote inside a quoted span becomes one quote,
        /// and each item is trimmed. E.g. "'a','b''c', d" gives a, b'c and d; "a," gives a and an
        /// empty item; null or blank gives an empty list.
        /// </summary>
        private static List<string> SplitToothKinds(string list)
        {
            List<string> items = new List<string>();
            if (list == null || list.Trim() == "")
                return items;
            StringBuilder sb = new StringBuilder();
            bool quoted = false;
            for (int i = 0; i < list.Length; i++)
            {
                char c = list[i];
                if (c == '\'')
                {
                    if (quoted && i + 1 < list.Length && list[i + 1] == '\'')
                    {
                        sb.Append('\'');
                        i++;
                    }
                    else
                    {
                        quoted = !quoted;
                    }
                }
                else if (c == ',' && !quoted)
                {
                    items.Add(sb.ToString().Trim());
                    sb.Length = 0;
                }
                else
                {
                    sb.Append(c);
                }
            }
            items.Add(sb.ToString().Trim());
            return items;
        }

        /// <summary>
        /// 初始化下拉列表
        /// </summary>
        /// <param name="cobox">下拉列表</param>
        /// <param name="TableName">表名</param>
        /// <param name="index">添加数列：0/1/2...</param>
        public void cmbAdd(ComboBox cobox, string TableName, int index)
        {
            cobox.Items.Clear();
            SqlDataReader read = gettable("select * from " + TableName);
            if (read.HasRows)
            {
                while (read.Read())
                {
                    // Convert.ToString turns a DBNull cell into "", so null and empty values in
                    // the chosen column are both skipped.
                    if (Convert.ToString(read[index]) != "" && Convert.ToString(read[index]) != null)
                    {
                        cobox.Items.Add(read[index].ToString());
                    }
                }
            }
            read.Close();
            con_close();
        }
        public void SelectCmd(string strcmd, string tb_name)
        {
            getcon();

            SqlCommand com = new SqlCommand(strcmd, MY_con);

            com.ExecuteNonQuery();



            //该类提供一组数据命令和一个数据库连接，用于填充 DataSet 和更新 Microsoft SQL Server 数据库。

            SqlDataAdapter sda = new SqlDataAdapter(com);

            // Fill appends rows to an existing table, so clearing it first makes a repeated call
            // replace the table's rows instead of adding to them.
            if (ds.Tables[tb_name] != null)
            {
                ds.Tables[tb_name].Clear();
            } 

            sda.Fill(ds, tb_name);

            con_close();

        }
        /// <summary>
        /// Refreshes five lookup tables in the shared ds, one SelectCmd per table, each opening and
        /// closing its own connection. It returns that same shared DataSet, so every caller sees
        /// later refreshes.
        /// </summary>
        public DataSet GetDs()
        {
            SelectCmd(select_xm, "tb_xm");
            SelectCmd(select_zt, "tb_zt");
            SelectCmd(select_plys, "tb_plys");
            SelectCmd(select_xmys, "tb_xmys");
            SelectCmd(select_paper, "tb_paper");
            return ds;
        }
        


    }
}
