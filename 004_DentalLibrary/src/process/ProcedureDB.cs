/*
 * Loads, for a set of orders, the production procedures that a department and one of its employees
 * work on. It folds the flat joined rows into OrderProcedureDetail objects, each holding
 * ProductProcedureDetail entries per product. Both query methods run one large SELECT over
 * mechanic, its grouped mdetail products, mprocedure, the department's product and procedure
 * tables and the mddetail completion records, sorted so that rows of one order arrive together.
 * They then walk the reader with a running group seeded from the first row. Rows that repeat the
 * group's keys are merged by joining text fields with "/". A key change closes the pending product
 * and order before a new group starts, and one more close runs after the loop. The list method
 * groups by order and procedure; the hashtable method groups by order alone and keys its result by
 * order id.
 */
using System;
using System.Collections;
using System.Data;
using System.Windows.Forms;
using System.Data.SqlClient;
using DentalLibrary.order;
using DentalLibrary.currentException;

namespace DentalLibrary.process
{
    /// <summary>
    /// One connection, command and reader are shared across the methods. Each method opens the
    /// connection and closes it in finally, so calls on one instance must not overlap.
    /// </summary>
    public class ProcedureDB
    {
        private SqlConnection con;
        private SqlCommand cmd;
        private SqlDataReader rd;        //数据索引器
        /// <summary>
        /// Takes the connection and command from connInit and sets the connection string; nothing
        /// is opened until a query method runs.
        /// </summary>
        public ProcedureDB(ConnectionInit connInit)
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

        /**********************
        * 返回OrderProcedureDetail的集合
        * *********************/
        public ArrayList selectOrdersProcedureInfoList(string _employeeName, string _departmentName
            , string _orderIDs, string _UpOrDowns,string Temp)
        {
            // Returns one OrderProcedureDetail for each run of consecutive rows that share orderID
            // and procedureID, in query order. On an exception the list holds the entries built so
            // far, and it is returned only if CurrentException.throwsSelectException returns.
            ArrayList OPDs=new ArrayList(); ;//保存operation
            try
            {
                con.Open();
                // Temp is put in front of the mprocedure and mddetail table names. _UpOrDowns is
                // appended after "Where 1=1" in the mdetail subquery, so it must be empty or begin
                // with AND. _orderIDs is inserted into two IN lists, so it must already be a
                // comma-separated list that SQL accepts. Only the employee and department names
                // are bound as parameters.
                string strSql = "SELECT " +
                    "    e.id AS orderID, " +
                    "    ISNULL(p.id, 0) AS procedureID, " +
                    "    ISNULL(CAST(p.isfinished AS int), -1) AS isFinished, " +
                    "    ISNULL(d.id, 0) AS productID, " +
                    "    ISNULL(d.toothkind, '') AS productName, " +
                    "    ISNULL(d.toothcount, 0) AS productsCount, " +
                    "    ISNULL(tmp.name, '-') AS employeeWorkNO, " +
                    "    ISNULL(tmp.dept, '-') AS departmentName, " +
                    "    ISNULL(tmp.id, 0) AS employeeID, " +
                    "    ISNULL(dp.deptprocedure, '-') AS departmentProcedureName, " +
                    "    CASE WHEN ISNULL(dp.deptprocedure, '') = ISNULL(tmp.deptprocedure, '') THEN ISNULL(tmp.produce, '-') ELSE '' END AS employeeProcedureName, " +
                     "    ISNULL(dd.eprocedure, '') AS departmentFinished, " +
                    "    CASE WHEN dd.ename = @employeeName AND dp.deptprocedure = tmp.deptprocedure THEN ISNULL(dd.eprocedure, '') ELSE '' END AS employeeFinished, " +
                    "     Isnull(p.Accepter,'') AccepterName " +
                    "FROM mechanic e " +
                    "LEFT JOIN (SELECT MIN(id) AS id, mid, COUNT(id) AS toothcount, toothkind " +
                    "    FROM mdetail " +
                    "    Where 1=1 " + _UpOrDowns +
                    "    GROUP BY mid, toothkind) d ON d.mid = e.id " +
                    "LEFT JOIN "+Temp+"mprocedure p ON p.mid = e.id AND isfinished <> 1  AND p.Dprocedure = @departmentName " +
                    "LEFT JOIN (SELECT DISTINCT dpr.pname " +
                    "    FROM dproduct dpr " +
                    "    LEFT JOIN dept d ON d.id = dpr.did " +
                    "    WHERE d.name = @departmentName) dpr ON dpr.pname = d.toothkind " +
                    "LEFT JOIN (SELECT ep.name, dp.dept, ep.id, dp.deptprocedure, epp.produce, ep.othername, dp.product " +
                    "    FROM depttoothproduce dp " +
                    "    LEFT JOIN employproduce epp ON epp.produce = dp.deptprocedure " +
                    "    LEFT JOIN employ ep ON ep.id = epp.eid " +
                    "    WHERE dp.dept = @departmentName AND ep.othername = @employeeName " +
                    ") tmp ON tmp.product = dpr.pname " +
                    "LEFT JOIN depttoothproduce dp ON dp.product = d.toothkind AND dp.dept = @departmentName " +
                    "LEFT JOIN (SELECT mid, mpid, dept, ename, proname, eprocedure, COUNT(eprocedure) AS proceudrecount " +
                    "    FROM "+Temp+"mddetail Where mid in(" + _orderIDs + ") " +
                    "    GROUP BY mid, mpid, dept, ename, proname, eprocedure) dd " +
                    "    ON ((eprocedure = '-' AND proname = d.toothkind) " +
                    "        OR (dd.dept = tmp.dept AND dd.eprocedure = dp.deptprocedure AND dd.proname = tmp.product)) " +
                    "       AND dd.mpid = p.id " +
                    "LEFT JOIN systemset st ON st.kind = tmp.dept AND st.value1 = tmp.deptprocedure " +
                    "WHERE dpr.pname IS NOT NULL AND e.id IN ("+_orderIDs+") " +
                    "ORDER BY e.id, tmp.name, d.toothkind, st.id";
                // The loop relies on these column rules. ISNULL turns missing joins into 0, -1 or
                // '-', so int.Parse never sees an empty value. isFinished is -1 when this
                // department has no unfinished mprocedure row. productID is the lowest mdetail id
                // per product kind, and productsCount is that kind's row count: ids 5, 8 and 9 of
                // one kind give productID 5 and count 3. WHERE dpr.pname IS NOT NULL keeps only
                // the kinds listed for the department.
                cmd.CommandText = strSql;
                cmd.Parameters.Clear();
                // Both names are bound as VarChar(50), and a null is sent as an empty string.
                // @employeeName is matched against employ.othername. The employee columns are
                // filled only where that employee's procedure equals the row's department
                // procedure; otherwise they are ''.
                cmd.Parameters.Add("@employeeName", SqlDbType.VarChar, 50).Value = _employeeName ?? "";
                cmd.Parameters.Add("@departmentName", SqlDbType.VarChar, 50).Value = _departmentName ?? "";
                cmd.Connection = con;
                rd = cmd.ExecuteReader();
                // Parameters are cleared right after ExecuteReader so the shared command carries
                // nothing into the next call.
                cmd.Parameters.Clear();
                // These locals hold the pending group: the order-level fields plus the product
                // currently being merged. PPDs holds the products already closed for the pending
                // order.
                string departmentName = "";//部门名称
                int employeeID = 0;//工号
                int orderID = 0;//订单号
                int isFinished = 2;//完成情况
                int procedureID = 0;//工序ID
                int productID = 0;//产品ID
                string productName = "";//产品名称
                int productsCount = 0;//产品枚数
                string departmentProcedureName = "";//部门工序
                string employeeProcedureName = "";//员工工序可修改
                string depFinishiOperator = "";//科室完成情况
                string empFinishiOperator = "";//员工完成情况
                string AccepterName = "";//接收人
                ArrayList PPDs=new ArrayList();//保存Product
                // The first row seeds the pending group. With no rows at all, the method writes
                // "not exist" to the console and returns an empty list.
                if (rd.Read())
                {
                    departmentName = rd["departmentName"].ToString();//部门名称
                    employeeID = int.Parse(rd["employeeID"].ToString());//工号
                    orderID = int.Parse(rd["orderID"].ToString());//订单号
                    isFinished = int.Parse(rd["isFinished"].ToString());//完成情况
                    procedureID = int.Parse(rd["procedureID"].ToString());//工序ID
                    productID = int.Parse(rd["productID"].ToString());//产品ID
                    productName = rd["productName"].ToString();//产品名称
                    productsCount = int.Parse(rd["productsCount"].ToString());//产品枚数
                    departmentProcedureName = rd["departmentProcedureName"].ToString();//部门工序
                    employeeProcedureName = rd["employeeProcedureName"].ToString();//员工工序可修改
                    empFinishiOperator = rd["employeeFinished"].ToString();
                    depFinishiOperator = rd["departmentFinished"].ToString();//科室完成情况
                    AccepterName = rd["AccepterName"].ToString();//接收人

                    // Each later row is compared with the pending group. The ORDER BY sorts by
                    // order id, employee name, product kind and systemset id, but not by procedure
                    // id. Only adjacent rows merge, so a procedure whose rows are split by another
                    // procedure's rows becomes more than one entry.
                    while (rd.Read())
                    {
                        //临时保存数据库中取出的值
                        string newDepartmentName = "";//部门名称
                        int newEmployeeID = 0;//工号
                        int newOrderID = 0;//订单号
                        int newIsFinished = 2;//完成情况
                        int newProcedureID = 0;//工序ID
                        int newProductID = 0;//产品ID
                        string newProductName = "";//产品名称
                        int newProductsCount = 0;//产品枚数
                        string newDepartmentProcedureName = "";//部门工序
                        string newEmployeeProcedureName = "";//员工工序可修改
                        string newDepFinishiOperator = "";//科室完成情况
                        string newEmpFinishiOperator = "";//员工完成情况
                        string newAccepterName = "";//接收人
                        newDepartmentName = rd["departmentName"].ToString();
                        newEmployeeID = int.Parse(rd["employeeID"].ToString());
                        newOrderID = int.Parse(rd["orderID"].ToString());
                        newIsFinished = int.Parse(rd["isFinished"].ToString());
                        newProcedureID = int.Parse(rd["procedureID"].ToString());
                        newProductID = int.Parse(rd["productID"].ToString());
                        newProductName = rd["productName"].ToString();
                        newProductsCount = int.Parse(rd["productsCount"].ToString());
                        newDepartmentProcedureName = rd["departmentProcedureName"].ToString();
                        newEmployeeProcedureName = rd["employeeProcedureName"].ToString();
                        newEmpFinishiOperator = rd["employeeFinished"].ToString();
                        newDepFinishiOperator = rd["departmentFinished"].ToString();
                        newAccepterName = rd["AccepterName"].ToString();
                        
                        // Same order and same procedure: the row belongs to the pending order
                        // entry.
                        if (newOrderID == orderID && newProcedureID == procedureID)
                        {//同一订单,同工序
                            // Same product as well: each of the four text fields is joined with
                            // "/", skipping empty sides. "" and "A" give "A", "A" and "B" give
                            // "A/B", and a repeated "A" gives "A/A". productsCount and the other
                            // numeric fields keep the first row's values.
                            if (newProductID == productID)
                            {//同一订单，同工序，同产品
                                //连接
                                departmentProcedureName = departmentProcedureName == "" ? newDepartmentProcedureName :
                                    newDepartmentProcedureName == "" ? departmentProcedureName :
                                    departmentProcedureName + "/" + newDepartmentProcedureName;
                                employeeProcedureName = employeeProcedureName == "" ? newEmployeeProcedureName :
                                    newEmployeeProcedureName == "" ? employeeProcedureName :
                                    employeeProcedureName + "/" + newEmployeeProcedureName;
                                depFinishiOperator = depFinishiOperator == "" ? newDepFinishiOperator :
                                    newDepFinishiOperator == "" ? depFinishiOperator :
                                    depFinishiOperator + "/" + newDepFinishiOperator;
                                empFinishiOperator = empFinishiOperator == "" ? newEmpFinishiOperator :
                                    newEmpFinishiOperator == "" ? empFinishiOperator :
                                    empFinishiOperator + "/" + newEmpFinishiOperator;
                                
                            }
                            else
                            {//同一订单，同工序，不同产品
                                //保存部分
                                ProductProcedureDetail ppd = new ProductProcedureDetail();
                                // A different product within the same order and procedure closes
                                // the pending product into PPDs, and the new row becomes the
                                // pending product. The order-level fields, AccepterName included,
                                // are not taken from this row.
                                ppd.setProductID(productID);
                                ppd.setProductName(productName);
                                ppd.setProductsCount(productsCount);
                                ppd.setDepartmentProcedureName(departmentProcedureName);
                                ppd.setEmployeeProcedureName(employeeProcedureName);
                                ppd.setDepartmentFinished(depFinishiOperator);
                                ppd.setEmployeeFinished(empFinishiOperator);

                                //添加到数组
                                PPDs.Add(ppd);

                                //赋值部分
                                productID = newProductID;
                                productName = newProductName;
                                productsCount = newProductsCount;
                                departmentProcedureName = newDepartmentProcedureName;
                                employeeProcedureName = newEmployeeProcedureName;
                                depFinishiOperator = newDepFinishiOperator;
                                empFinishiOperator = newEmpFinishiOperator;
                            }
                        }
                        else
                        {//不同订单或不同工序
                            //保存部分
                            OrderProcedureDetail opd = new OrderProcedureDetail();
                            // Key change: the pending product is added to PPDs, PPDs is attached
                            // to a new order entry, and this row then seeds a fresh group.
                            ProductProcedureDetail ppd = new ProductProcedureDetail();
                            ppd.setProductID(productID);
                            ppd.setProductName(productName);
                            ppd.setProductsCount(productsCount);
                            ppd.setDepartmentProcedureName(departmentProcedureName);
                            ppd.setEmployeeProcedureName(employeeProcedureName);
                            ppd.setDepartmentFinished(depFinishiOperator);
                            ppd.setEmployeeFinished(empFinishiOperator);
                            PPDs.Add(ppd);

                            opd.setAccepterName(AccepterName);
                            opd.setDepartmentName(departmentName);
                            opd.setEmployeeID(employeeID);
                            opd.setOrderID(orderID);
                            opd.setIsFinished(isFinished);
                            opd.setProcedureID(procedureID);
                            opd.setProductProcedureDetailArr(PPDs);
                            OPDs.Add(opd);

                            //赋值部分
                            departmentName = newDepartmentName;
                            employeeID = newEmployeeID;
                            orderID = newOrderID;
                            isFinished = newIsFinished;
                            procedureID = newProcedureID;
                            productID = newProductID;
                            productName = newProductName;
                            productsCount = newProductsCount;
                            departmentProcedureName = newDepartmentProcedureName;
                            employeeProcedureName = newEmployeeProcedureName;
                            depFinishiOperator = newDepFinishiOperator;
                            empFinishiOperator = newEmpFinishiOperator;
                            AccepterName = newAccepterName;
                            // Starts an empty product list for the new group rather than reusing
                            // the one just passed to the closed entry.
                            PPDs = new ArrayList();
                        }
                    }
                    //添加到数组
                    {//保存
                        // Final close: inside the loop only a following row closes a group, so
                        // without this block the last order would be lost.
                        OrderProcedureDetail opd = new OrderProcedureDetail();
                        ProductProcedureDetail ppd = new ProductProcedureDetail();
                        ppd.setProductID(productID);
                        ppd.setProductName(productName);
                        ppd.setProductsCount(productsCount);
                        ppd.setDepartmentProcedureName(departmentProcedureName);
                        ppd.setEmployeeProcedureName(employeeProcedureName);
                        ppd.setDepartmentFinished(depFinishiOperator);
                        ppd.setEmployeeFinished(empFinishiOperator);
                        PPDs.Add(ppd);

                        opd.setAccepterName(AccepterName);
                        opd.setDepartmentName(departmentName);
                        opd.setEmployeeID(employeeID);
                        opd.setOrderID(orderID);
                        opd.setIsFinished(isFinished);
                        opd.setProcedureID(procedureID);
                        opd.setProductProcedureDetailArr(PPDs);
                        OPDs.Add(opd);
                    }
                }
                else
                {
                    Console.WriteLine("not exist");
                }
                rd.Close();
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
            // Empty when the query returned no rows; partial if an exception stopped the walk and
            // the helper returned.
            return OPDs;
        }

        /**********************
        * 返回一个hashtable
        * orderID为key, OPD为值
        * 
        * User Guide
        *            hashtable.Add(opd.getOrderID(), opd); //保存订单号为key，opd为值（保存到HashTable里面的值，只能是类，不能是数组）
        *             OrderProcedureDetail result = (OrderProcedureDetail)hashtable[orderid]; //获得订单号为orderid的OPD值
        * *********************/
        public Hashtable selectOrdersProcedureInfoHashtable(string _employeeName, string _departmentName, string _orderIDs)
        {
            // Returns a Hashtable from order id to OrderProcedureDetail. Unlike the list method,
            // it groups by order alone, matches mprocedure on dname, uses the unprefixed tables
            // and carries no accepter name. Each order also gets a Hashtable of its products keyed
            // by product name.
            Hashtable OPDs = new Hashtable();//保存operation
            try
            {
                con.Open();
                // Only _orderIDs is spliced into the text, once, in the final IN list, and
                // mddetail is grouped over all of its rows. The column rules match
                // selectOrdersProcedureInfoList: the ISNULL fallbacks keep int.Parse working,
                // isFinished -1 means no unfinished procedure row for the department, and
                // productID is the lowest mdetail id per product kind.
                string strSql = "SELECT " +
                    "    e.id AS orderID, " +
                    "    ISNULL(p.id, 0) AS procedureID, " +
                    "    ISNULL(CAST(p.isfinished AS int), -1) AS isFinished, " +
                    "    ISNULL(d.id, 0) AS productID, " +
                    "    ISNULL(d.toothkind, '') AS productName, " +
                    "    ISNULL(d.toothcount, 0) AS productsCount, " +
                    "    ISNULL(tmp.name, '-') AS employeeWorkNO, " +
                    "    ISNULL(tmp.dept, '-') AS departmentName, " +
                    "    ISNULL(tmp.id, 0) AS employeeID, " +
                    "    ISNULL(dp.deptprocedure, '-') AS departmentProcedureName, " +
                    "    CASE WHEN ISNULL(dp.deptprocedure, '') = ISNULL(tmp.deptprocedure, '') THEN ISNULL(tmp.produce, '-') ELSE '' END AS employeeProcedureName, " +
                     "    ISNULL(dd.eprocedure, '') AS departmentFinished, " +
                    "    CASE WHEN dd.ename = @employeeName AND dp.deptprocedure = tmp.deptprocedure THEN ISNULL(dd.eprocedure, '') ELSE '' END AS employeeFinished " +
                    "FROM mechanic e " +
                    "LEFT JOIN (SELECT MIN(id) AS id, mid, COUNT(id) AS toothcount, toothkind " +
                    "    FROM mdetail " +
                    "    GROUP BY mid, toothkind) d ON d.mid = e.id " +
                    "LEFT JOIN mprocedure p ON p.mid = e.id AND isfinished <> 1  AND p.dname = @departmentName " +
                    "LEFT JOIN (SELECT DISTINCT dpr.pname " +
                    "    FROM dproduct dpr " +
                    "    LEFT JOIN dept d ON d.id = dpr.did " +
                    "    WHERE d.name = @departmentName) dpr ON dpr.pname = d.toothkind " +
                    "LEFT JOIN (SELECT ep.name, dp.dept, ep.id, dp.deptprocedure, epp.produce, ep.othername, dp.product " +
                    "    FROM depttoothproduce dp " +
                    "    LEFT JOIN employproduce epp ON epp.produce = dp.deptprocedure " +
                    "    LEFT JOIN employ ep ON ep.id = epp.eid " +
                    "    WHERE dp.dept = @departmentName AND ep.othername = @employeeName " +
                    ") tmp ON tmp.product = dpr.pname " +
                    "LEFT JOIN depttoothproduce dp ON dp.product = d.toothkind AND dp.dept = @departmentName " +
                    "LEFT JOIN (SELECT mid, mpid, dept, ename, proname, eprocedure, COUNT(eprocedure) AS proceudrecount " +
                    "    FROM mddetail " +
                    "    GROUP BY mid, mpid, dept, ename, proname, eprocedure) dd " +
                    "    ON ((eprocedure = '-' AND proname = d.toothkind) " +
                    "        OR (dd.dept = tmp.dept AND dd.eprocedure = dp.deptprocedure AND dd.proname = tmp.product)) " +
                    "       AND dd.mpid = p.id " +
                    "LEFT JOIN systemset st ON st.kind = tmp.dept AND st.value1 = tmp.deptprocedure " +
                    "WHERE dpr.pname IS NOT NULL AND e.id IN ("+_orderIDs+") " +
                    "ORDER BY e.id, tmp.name, d.toothkind, st.id";
                cmd.CommandText = strSql;
                cmd.Parameters.Clear();
                cmd.Parameters.Add("@employeeName", SqlDbType.VarChar, 50).Value = _employeeName ?? "";
                cmd.Parameters.Add("@departmentName", SqlDbType.VarChar, 50).Value = _departmentName ?? "";
                cmd.Connection = con;
                rd = cmd.ExecuteReader();
                cmd.Parameters.Clear();
                string departmentName = "";//部门名称
                int employeeID = 0;//工号
                int orderID = 0;//订单号
                int isFinished = 2;//完成情况
                int procedureID = 0;//工序ID
                int productID = 0;//产品ID
                string productName = "";//产品名称
                int productsCount = 0;//产品枚数
                string departmentProcedureName = "";//部门工序
                string employeeProcedureName = "";//员工工序可修改
                string depFinishiOperator = "";//科室完成情况
                string empFinishiOperator = "";//员工完成情况
                // PPDs and phash hold the same closed products of the pending order, PPDs in order
                // of appearance and phash by product name.
                ArrayList PPDs = new ArrayList();//保存Product
                Hashtable phash = new Hashtable();//保存product的hash表
                // An empty result prints "not exist" and returns an empty Hashtable.
                if (rd.Read())
                {
                    departmentName = rd["departmentName"].ToString();//部门名称
                    employeeID = int.Parse(rd["employeeID"].ToString());//工号
                    orderID = int.Parse(rd["orderID"].ToString());//订单号
                    isFinished = int.Parse(rd["isFinished"].ToString());//完成情况
                    procedureID = int.Parse(rd["procedureID"].ToString());//工序ID
                    productID = int.Parse(rd["productID"].ToString());//产品ID
                    productName = rd["productName"].ToString();//产品名称
                    productsCount = int.Parse(rd["productsCount"].ToString());//产品枚数
                    departmentProcedureName = rd["departmentProcedureName"].ToString();//部门工序
                    employeeProcedureName = rd["employeeProcedureName"].ToString();//员工工序可修改
                    empFinishiOperator = rd["employeeFinished"].ToString();
                    depFinishiOperator = rd["departmentFinished"].ToString();//科室完成情况

                    // Same walk as the list method, but the break key is only the order id.
                    // procedureID, isFinished, departmentName and employeeID are kept from the
                    // first row of each order.
                    while (rd.Read())
                    {
                        //临时保存数据库中取出的值
                        string newDepartmentName = "";//部门名称
                        int newEmployeeID = 0;//工号
                        int newOrderID = 0;//订单号
                        int newIsFinished = 2;//完成情况
                        int newProcedureID = 0;//工序ID
                        int newProductID = 0;//产品ID
                        string newProductName = "";//产品名称
                        int newProductsCount = 0;//产品枚数
                        string newDepartmentProcedureName = "";//部门工序
                        string newEmployeeProcedureName = "";//员工工序可修改
                        string newDepFinishiOperator = "";//科室完成情况
                        string newEmpFinishiOperator = "";//员工完成情况
                        newDepartmentName = rd["departmentName"].ToString();
                        newEmployeeID = int.Parse(rd["employeeID"].ToString());
                        newOrderID = int.Parse(rd["orderID"].ToString());
                        newIsFinished = int.Parse(rd["isFinished"].ToString());
                        newProcedureID = int.Parse(rd["procedureID"].ToString());
                        newProductID = int.Parse(rd["productID"].ToString());
                        newProductName = rd["productName"].ToString();
                        newProductsCount = int.Parse(rd["productsCount"].ToString());
                        newDepartmentProcedureName = rd["departmentProcedureName"].ToString();
                        newEmployeeProcedureName = rd["employeeProcedureName"].ToString();
                        newEmpFinishiOperator = rd["employeeFinished"].ToString();
                        newDepFinishiOperator = rd["departmentFinished"].ToString();
                        //判断
                        if (newOrderID == orderID)
                        {//同一订单
                            // Same product: the four text fields are joined with "/", skipping
                            // empty sides, while productID and productsCount stay from the first
                            // row.
                            if (newProductID == productID)
                            {//同一订单，同产品
                                //连接
                                departmentProcedureName = departmentProcedureName == "" ? newDepartmentProcedureName :
                                    newDepartmentProcedureName == "" ? departmentProcedureName :
                                    departmentProcedureName + "/" + newDepartmentProcedureName;
                                employeeProcedureName = employeeProcedureName == "" ? newEmployeeProcedureName :
                                    newEmployeeProcedureName == "" ? employeeProcedureName :
                                    employeeProcedureName + "/" + newEmployeeProcedureName;
                                depFinishiOperator = depFinishiOperator == "" ? newDepFinishiOperator :
                                    newDepFinishiOperator == "" ? depFinishiOperator :
                                    depFinishiOperator + "/" + newDepFinishiOperator;
                                empFinishiOperator = empFinishiOperator == "" ? newEmpFinishiOperator :
                                    newEmpFinishiOperator == "" ? empFinishiOperator :
                                    empFinishiOperator + "/" + newEmpFinishiOperator;
                                
                            }
                            else
                            {//同一订单，不同产品
                                //保存部分
                                ProductProcedureDetail ppd = new ProductProcedureDetail();
                                // A closed product is added to both collections. Hashtable.Add
                                // throws on a key that is already present, so if a product name
                                // comes back in one order after another product, the walk ends in
                                // the catch block.
                                ppd.setProductID(productID);
                                ppd.setProductName(productName);
                                ppd.setProductsCount(productsCount);
                                ppd.setDepartmentProcedureName(departmentProcedureName);
                                ppd.setEmployeeProcedureName(employeeProcedureName);
                                ppd.setDepartmentFinished(depFinishiOperator);
                                ppd.setEmployeeFinished(empFinishiOperator);

                                //添加到数组
                                PPDs.Add(ppd);
                                phash.Add(productName, ppd);

                                //赋值部分
                                productID = newProductID;
                                productName = newProductName;
                                productsCount = newProductsCount;
                                departmentProcedureName = newDepartmentProcedureName;
                                employeeProcedureName = newEmployeeProcedureName;
                                depFinishiOperator = newDepFinishiOperator;
                                empFinishiOperator = newEmpFinishiOperator;
                            }
                        }
                        else
                        {//不同订单
                            //保存部分
                            OrderProcedureDetail opd = new OrderProcedureDetail();
                            // Order change: the pending product is closed, and the order entry
                            // gets both product collections and is stored under its order id. This
                            // row then seeds a new group with new collections.
                            ProductProcedureDetail ppd = new ProductProcedureDetail();
                            ppd.setProductID(productID);
                            ppd.setProductName(productName);
                            ppd.setProductsCount(productsCount);
                            ppd.setDepartmentProcedureName(departmentProcedureName);
                            ppd.setEmployeeProcedureName(employeeProcedureName);
                            ppd.setDepartmentFinished(depFinishiOperator);
                            ppd.setEmployeeFinished(empFinishiOperator);

                            PPDs.Add(ppd);
                            phash.Add(productName, ppd);

                            opd.setDepartmentName(departmentName);
                            opd.setEmployeeID(employeeID);
                            opd.setOrderID(orderID);
                            opd.setIsFinished(isFinished);
                            opd.setProcedureID(procedureID);
                            opd.setProductProcedureDetailArr(PPDs);
                            opd.setProductProcedureDetailHash(phash);

                            // The keys are boxed int order ids, so lookups must use an int, not
                            // its string form. Because the ORDER BY starts with e.id, each order
                            // forms one contiguous run and each id is added once.
                            OPDs.Add(orderID, opd);//保存订单号为key，opd为值

                            //赋值部分
                            departmentName = newDepartmentName;
                            employeeID = newEmployeeID;
                            orderID = newOrderID;
                            isFinished = newIsFinished;
                            procedureID = newProcedureID;
                            productID = newProductID;
                            productName = newProductName;
                            productsCount = newProductsCount;
                            departmentProcedureName = newDepartmentProcedureName;
                            employeeProcedureName = newEmployeeProcedureName;
                            depFinishiOperator = newDepFinishiOperator;
                            empFinishiOperator = newEmpFinishiOperator;
                            PPDs = new ArrayList();
                            phash = new Hashtable();
                        }
                    }
                    //添加到数组
                    {//保存
                        // Final close for the last order, which no following row closes.
                        OrderProcedureDetail opd = new OrderProcedureDetail();
                        ProductProcedureDetail ppd = new ProductProcedureDetail();
                        ppd.setProductID(productID);
                        ppd.setProductName(productName);
                        ppd.setProductsCount(productsCount);
                        ppd.setDepartmentProcedureName(departmentProcedureName);
                        ppd.setEmployeeProcedureName(employeeProcedureName);
                        ppd.setDepartmentFinished(depFinishiOperator);
                        ppd.setEmployeeFinished(empFinishiOperator);

                        PPDs.Add(ppd);
                        phash.Add(productName, ppd);

                        opd.setDepartmentName(departmentName);
                        opd.setEmployeeID(employeeID);
                        opd.setOrderID(orderID);
                        opd.setIsFinished(isFinished);
                        opd.setProcedureID(procedureID);
                        opd.setProductProcedureDetailArr(PPDs);
                        opd.setProductProcedureDetailHash(phash);

                        OPDs.Add(orderID, opd);//保存订单号为key，opd为值
                    }
                }
                else
                {
                    Console.WriteLine("not exist");
                }
                rd.Close();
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
            // After an exception, whatever was built is returned only if the select helper
            // returns.
            return OPDs;
        }
    }
}
