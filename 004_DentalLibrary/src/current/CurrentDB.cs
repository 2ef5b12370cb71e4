/*
 * Runs lookup queries against the mechanic, mprocedure and hospital tables, returning distinct
 * values for selection lists, the largest id recorded for an order number, or the table produced
 * by a caller-supplied query. Every method reuses one connection and one command, both taken from
 * the ConnectionInit given to the constructor. Each list query opens the connection, sets the
 * command text and any parameters, copies the rows into a list and closes the connection in
 * finally. Because that state is shared, calls on one instance must not overlap. When a list query
 * fails, the error goes to the CurrentException helpers and the method returns the rows collected
 * so far, often none.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Collections;

namespace DentalLibrary.current
{
    /**在这里操作数据库，如果有注册服务子系统，那么使用继承方法重写代码，如果没有，那么直接修改这个类*/
    public class CurrentDB
    {
        private SqlConnection con;
        /// <summary>
        /// Reused by every query. Methods that bind parameters clear the old ones first, since
        /// values from the previous call would otherwise still be attached.
        /// </summary>
        private SqlCommand cmd;
        /// <summary>
        /// Holds the reader of the most recent query; each call replaces it.
        /// </summary>
        private SqlDataReader rd;

        public CurrentDB(ConnectionInit connInit)
        {
            try
            {
                // The connection string is set from ConnectionInit after the connection is
                // obtained. If any step throws, the exception goes to
                // throwsCanNotCreateConnectionException and any field not yet assigned stays null.
                this.con = connInit.getConnection();
                con.ConnectionString = connInit.getConnectionString();
                this.cmd = connInit.getCommand();
            }
            catch (Exception e)
            {
                currentException.CurrentException.throwsCanNotCreateConnectionException(e);
            }
        }

        //获得地区
        public ArrayList getAreas()
        {
            ArrayList areas = new ArrayList();
            try
            {
                con.Open();
                // The <> '' test drops empty areas, and rows with a NULL area drop too because a
                // comparison with NULL is never true; results come back sorted.
                String select = "SELECT DISTINCT area FROM mechanic WHERE area <> '' ORDER BY area";
                cmd.CommandText = (select);
                cmd.Connection = con;

                rd = cmd.ExecuteReader();
                while (rd.Read())
                {
                    // rd[0] is added as the raw column value, so list items are objects, not
                    // necessarily strings.
                    areas.Add(rd[0]); 
                }
            }
            catch (Exception e)
            {
                currentException.CurrentException.throwsSelectException(e);
            }
            finally
            {
                // The check skips Close when Open itself failed and the connection never opened.
                if (con.State == ConnectionState.Open)
                    con.Close();
            }
            return areas;
        }

        //获得医院
        public ArrayList getHospitals(String area)
        {
            ArrayList hospitals = new ArrayList();
            try
            {
                con.Open();
                String select = "SELECT DISTINCT hname FROM mechanic WHERE hname <> '' AND area = @area ORDER BY hname";
                cmd.CommandText = (select);
                cmd.Parameters.Clear();
                // A null argument becomes "", so getHospitals(null) looks for rows whose area is
                // the empty string rather than failing to bind the parameter.
                cmd.Parameters.AddWithValue("@area", area ?? "");
                cmd.Connection = con;
                rd = cmd.ExecuteReader();
                while (rd.Read())
                {
                    hospitals.Add(rd[0]);
                }
            }
            catch (Exception e)
            {
                currentException.CurrentException.throwsSelectException(e);
            }
            finally
            {
                if (con.State == ConnectionState.Open)
                    con.Close();
            }
            return hospitals;
        }

        //获得医生
        public ArrayList getDoctors(String area, String hospital)
        {
            ArrayList doctors = new ArrayList();
            try
            {
                con.Open();
                // Both filters apply, so a doctor is listed only for the exact area and hospital
                // pair given; a null in either argument becomes "" as in getHospitals.
                String select = "SELECT DISTINCT dname FROM mechanic WHERE dname <> '' AND area = @area AND hname = @hospital ORDER BY dname";
                cmd.CommandText = (select);
                cmd.Parameters.Clear();
                cmd.Parameters.AddWithValue("@area", area ?? "");
                cmd.Parameters.AddWithValue("@hospital", hospital ?? "");
                cmd.Connection = con;

                rd = cmd.ExecuteReader();
                while (rd.Read())
                {
                    doctors.Add(rd[0]);
                }
            }
            catch (Exception e)
            {
                currentException.CurrentException.throwsSelectException(e);
            }
            finally
            {
                if (con.State == ConnectionState.Open)
                    con.Close();
            }
            return doctors;
        }

        //获得部门
        public ArrayList getDepts()
        {
            ArrayList departments = new ArrayList();
            try
            {
                con.Open();
                // Unlike the other lists, this query has no blank filter, so an empty department
                // name can be returned, and a NULL would arrive as DBNull.Value.
                String select = "SELECT DISTINCT dname FROM mprocedure ORDER BY dname";
                cmd.CommandText = (select);
                cmd.Connection = con;

                rd = cmd.ExecuteReader();
                while (rd.Read())
                {
                    departments.Add(rd[0]); 
                }
            }
            catch (Exception e)
            {
                currentException.CurrentException.throwsSelectException(e);
            }
            finally
            {
                if (con.State == ConnectionState.Open)
                    con.Close();
            }
            return departments;
        }

        //获得业务员
        public ArrayList getSalesmans()
        {
            ArrayList salesmans = new ArrayList();
            try
            {
                con.Open();
                String select = "SELECT DISTINCT sendman FROM mechanic WHERE sendman <> '' ORDER BY sendman";
                cmd.CommandText = (select);
                cmd.Connection = con;
                rd = cmd.ExecuteReader();
                while (rd.Read())
                {
                    salesmans.Add(rd[0]);
                }
            }
            catch (Exception e)
            {
                currentException.CurrentException.throwsSelectException(e);
            }
            finally
            {
                if (con.State == ConnectionState.Open)
                    con.Close();
            }
            return salesmans;
        }

        //获得盒号
        public ArrayList getBoxNos()
        {
            ArrayList boxNos = new ArrayList();
            try
            {
                con.Open();
                String select = "SELECT DISTINCT boxno FROM mechanic WHERE boxno <> '' ORDER BY boxno";
                cmd.CommandText = (select);
                cmd.Connection = con;
                rd = cmd.ExecuteReader();
                while (rd.Read())
                {
                    boxNos.Add(rd[0]);
                }
            }
            catch (Exception e)
            {
                currentException.CurrentException.throwsSelectException(e);
            }
            finally
            {
                if (con.State == ConnectionState.Open)
                    con.Close();
            }
            return boxNos;
        }

        //获得客户类型
        public ArrayList getCustomerType()
        {
            ArrayList customerType = new ArrayList();
            try
            {
                con.Open();
                // Customer types come from the hospital table, not from mechanic like most lists
                // here.
                String select = "SELECT DISTINCT cuskind FROM hospital WHERE cuskind <> '' ORDER BY cuskind";
                cmd.CommandText = (select);
                cmd.Connection = con;

                rd = cmd.ExecuteReader();
                while (rd.Read())
                {
                    customerType.Add(rd[0]);
                }
            }
            catch (Exception e)
            {
                currentException.CurrentException.throwsSelectException(e);
            }
            finally
            {
                if (con.State == ConnectionState.Open)
                    con.Close();
            }
            return customerType;
        }

        //通过订单号查最大流水号
        public String getMaxOrderIDByOrderNO(String orderNO)
        {
            String maxOrderID = "";
            try
            {
                con.Open();
                // MAX over no matching rows still yields one NULL row, so Read succeeds and
                // DBNull's ToString gives "". An unknown order number therefore returns "" just
                // like a failed query.
                String select = "SELECT MAX(id) FROM mechanic WHERE factureno = @orderNO";
                cmd.CommandText = (select);
                cmd.Parameters.Clear();
                cmd.Parameters.AddWithValue("@orderNO", orderNO ?? "");
                cmd.Connection = con;

                rd = cmd.ExecuteReader();
                if (rd.Read())
                {
                    maxOrderID = rd[0].ToString();
                }
            }
            catch (Exception e)
            {
                currentException.CurrentException.throwsSelectException(e);
            }
            finally
            {
                if (con.State == ConnectionState.Open)
                    con.Close();
            }
            return maxOrderID;
        }

        /// <summary>
        /// Runs the SQL text exactly as given, with no parameters, and returns the first result
        /// table. Unlike the other methods it has no catch, so errors reach the caller after the
        /// connection is closed.
        /// </summary>
        public DataTable getCompanyInfo(String sqlstr)
        {//从数据库中获得公司的信息

            if (con.State == ConnectionState.Closed) con.Open();//增加判断是否打开
            SqlDataAdapter da = new SqlDataAdapter(sqlstr, con);
            DataSet ds = new DataSet();
            try
            {
                da.Fill(ds);
            }
            finally
            {
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
            }
            // A statement that returns no result set leaves the DataSet with no tables, and this
            // index then throws outside the try.
            return ds.Tables[0];
        }

    }
}
