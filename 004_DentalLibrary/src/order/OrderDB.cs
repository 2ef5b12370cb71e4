/*
 * Reads dental lab orders from SQL Server and turns joined result sets, one row per tooth, into
 * OrderDetail, ProductDetail and OrderStatDetail objects for paging, single lookup, export and
 * statistics. The constructor takes one connection and one command from ConnectionInit and copies
 * the connection string into SqlHelper's static field. Most methods then open that shared
 * connection, set the shared command's text, read through the shared reader field and close the
 * connection in finally, so calls on one instance must run one at a time. The list builders walk
 * rows sorted by order id and then product name, merging consecutive rows of the same order and
 * product, and call getPostCount through SqlHelper for each finished product group. The statistics
 * methods take the name list from getProdutList and fill arrays whose indexes follow that list;
 * every condition string is appended after WHERE 1 = 1, so it must begin with AND and may use the
 * aliases e, mp and h.
 */
using DentalLibrary.currentException;
using SQLServer;
using System;
using System.Collections;
using System.Data;
using System.Data.SqlClient;
using System.Linq;

namespace DentalLibrary.order
{
    /// <summary>
    /// 订单的数据库操作类
    /// </summary>
    public class OrderDB
    {
        /// <summary>
        /// Connection shared by every query method except getPostCount and getOrderSub. Each method
        /// opens it at its start and closes it in its finally block, so a call that overlaps
        /// another call on the same instance would try to open a connection that is already open,
        /// and SqlConnection.Open throws in that case.
        /// </summary>
        private SqlConnection con;
        private SqlCommand cmd;
        /// <summary>
        /// Reader for the query in progress, replaced by each ExecuteReader call on cmd. While it
        /// is open on con, the per-product counts needed by the list builders are fetched by
        /// getPostCount through SqlHelper with the stored connection string rather than on con.
        /// </summary>
        private SqlDataReader rd;

        // 创建SqlConnection对象
        public OrderDB(ConnectionInit connInit)
        {
            try
            {
                // The connection and the command both come from connInit. The connection string is
                // then assigned to the connection and also stored for SqlHelper, so both access
                // paths in this class point at the same database.
                con = connInit.getConnection();
                con.ConnectionString = connInit.getConnectionString();
                // This field is static and shared across the whole process: each new OrderDB
                // overwrites it. getPostCount and getOrderSub read it on every call, so those two
                // methods use whichever connection string the most recently constructed instance
                // stored.
                SqlHelper.CONN_STRING_NON_DTC_COMMUNITY = connInit.getConnectionString();
                cmd = connInit.getCommand();   
            }
            catch(Exception ex)
            {
                // A failure while fetching the connection, the command or the string is passed to
                // CurrentException. If that call returns, any field not yet assigned stays null,
                // and the first query method would then fail on con or cmd.
                CurrentException.throwsCanNotCreateConnectionException(ex);   
            }
        }

        /// <summary>
        /// 获得满足条件的记录数
        /// </summary>
        /// <returns></returns>
        public int getOrderCount(string sqlConditionStr)
        {
            // Stays 0 when no row is read, or when the exception handler below returns instead of
            // throwing.
            int count = 0;            
            
            try
            {
                con.Open();

                // Counts the joined rows of mechanic with unfinished mprocedure rows and with
                // hospital matched by name. These are the same joins used by the paging subqueries
                // in selectOrdersInfoList, so one condition string fits both. A null condition
                // concatenates as nothing, which counts every row.
                string sqlCommand = "SELECT COUNT(0) " +
                    "FROM mechanic e LEFT JOIN mprocedure mp " +
                    "ON e.id = mp.mid AND mp.isfinished = 0 " +
                    "LEFT JOIN hospital h ON h.name = e.hname " +
                    "WHERE 1 = 1 " + sqlConditionStr;

                cmd.CommandText = sqlCommand;
                cmd.Connection = con;

                // No parameters are bound here. The parameterized methods clear cmd.Parameters
                // right after executing, so none are left over from an earlier call.
                rd = cmd.ExecuteReader();

                // COUNT without GROUP BY yields exactly one row. The loop keeps the last value
                // read, and its text is parsed to the total, so "37" becomes 37.
                while (rd.Read())
                {
                    count = int.Parse(rd[0].ToString());
                }

                rd.Close();
            }
            catch (Exception ex)
            {
                CurrentException.throwsSelectException(ex);
            }
            finally
            {
                // con is closed on every path, so the next method can open it again. The state
                // check skips a connection that never reached Open.
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
            }
            return count;
        }

        /// <summary>
        /// 获取指定记录数量的资料
        /// </summary>
        /// <param name="pageNow">当前页数</param>
        /// <param name="eachRecords">每页记录数</param>
        /// <returns>返回OrderDetail的数组链表的页码下的记录</returns>
        public ArrayList selectOrdersInfoList(int pageNow, int eachRecords, 
            string sqlConditionStr, string country)
        {
            // Receives one OrderDetail per order id on the requested page, in id order. It stays
            // empty when nothing matches.
            ArrayList orderInfoArr = new ArrayList();
            try
            {
                con.Open();                

                // Returns one row per mdetail line, widened by finance, unfinished procedure,
                // material, lost-tooth and country-name joins. ISNULL turns missing text into ''
                // and missing numbers into 0, so the ToString and Parse calls below receive
                // values. Date columns keep their datetime type under ISNULL, which the (DateTime)
                // casts rely on. ORDER BY e.id, d.toothkind places all rows of one order together
                // and, within an order, all rows of one product together; the grouping loop below
                // depends on this.
                string sqlCommand = "SELECT e.id, " +
                    "ISNULL(e.factureno, '') AS orderno, " +
                    "ISNULL(e.customnum, '') AS ordercustomerno, " +
                    "ISNULL(e.area, '') AS orderarea, " +
                    "ISNULL(e.hname, '') AS orderhospital, " +
                    "ISNULL(e.dname, '') AS orderdoctor, " +
                    "ISNULL(e.pname, '') AS orderpatient, " +
                    "ISNULL(e.acceptdate, '') AS orderacceptdate, " +
                    "ISNULL(e.finished, 0) AS orderfinished, " +
                    "ISNULL(e.needsend, 0) AS orderSendState, " +
                    "ISNULL(e.sub, 0.0) AS ordersub, " +
                    "ISNULL(priced, 0.0) AS orderpriced, " +
                    "ISNULL(e.sendman, '') AS ordersalesman, " +
                    "ISNULL(e.deliverdate, '') AS orderdeliverdate, " +
                    "ISNULL(e.boxno, '') AS orderboxno, " +
                    "ISNULL(e.finishdate, '') AS orderfinishdate, " +
                    "ISNULL(e.sendtime, '') AS ordersendtime, " +
                    "ISNULL(e.remark, '') AS orderRemark, " +
                    "ISNULL(prokind, '') AS orderType, " +
                    "ISNULL(mquality, '') AS ordertryintype, " +
                    "ISNULL(trystate, '') AS ordertryinstate, " +
                    "ISNULL(redokind, '') AS orderredokind, " +
                    "ISNULL(isfree, '') AS orderisfree, " +

                    "f.fdate AS orderpaiddate, " +
                    "ISNULL(mp.dname, '') AS orderdept, " +
                    "ISNULL(d.toothkind, '') AS product, " +
                    "ISNULL(d.tposition, '') AS productposition, " +
                    "ISNULL(d.color, '') AS productcolor, " +
                    "ISNULL(price, 0.0) AS productprice, " +
                    "ISNULL(b.mname, '') AS material, " +
                    "ISNULL(b.mcount, 0) AS materialcount, " +
                    "ISNULL(p.fname, '') AS productForeignName, " +
                    "ISNULL(bl.start, 0) AS lostToothPosition " +
                    "FROM mechanic e " +
                    "LEFT JOIN mdetail d " +
                    "ON e.id = d.mid " +
                    "LEFT JOIN countryp p ON p.pname = d.toothkind AND p.cname = @country " +
                    "LEFT JOIN mfinance f " +
                    "ON e.id = f.mid " +
                    "LEFT JOIN mprocedure mp " +
                    "ON e.id = mp.mid AND isfinished = 0 " +
                    "LEFT JOIN binmaterial b " +
                    "ON e.id = b.mid AND d.toothkind = b.proname " +
                    "LEFT JOIN bridgeandlost bl " +
                    "ON bl.mid = e.id AND bl.kind = 1 AND bl.start = d.tposition AND bl.proname = d.toothkind " +
                    " LEFT JOIN hospital h ON h.name = e.hname " +
                    "WHERE e.id " +
                    "IN(SELECT TOP " + eachRecords + " e.id " +
                        "FROM mechanic e LEFT JOIN mprocedure mp " +
                        "ON e.id = mp.mid AND mp.isfinished = 0 " +
                        "LEFT JOIN hospital h ON h.name = e.hname " +
                        "WHERE e.id " +
                        "NOT IN (SELECT TOP " + ((pageNow - 1) * eachRecords) + " e.id " +
                            "FROM mechanic e LEFT JOIN mprocedure mp " +
                            "ON e.id = mp.mid AND mp.isfinished = 0 " +
                            "LEFT JOIN hospital h ON h.name = e.hname " +
                            "WHERE 1 = 1 " + sqlConditionStr +
                            " ORDER BY e.id) " +
                    sqlConditionStr +
                    " ORDER BY e.id) " +
                    "GROUP BY e.ID," +
                    "e.FactureNo," +
                    "e.CustomNum," +
                    "e.Area," +
                    "e.HName," +
                    "e.sub," +
                    "e.DName," +
                    "e.PName," +
                    "e.AcceptDate," +
                    "e.Finished," +
                    "e.needsend," +
                    "e.Priced,e.SendMan," +
                    "e.DeliverDate," +
                    "e.BoxNo," +
                    "e.FinishDate," +
                    "e.SendTime," +
                    "e.Remark," +
                    "e.ProKind," +
                    "e.TryState," +
                    "e.ReDoKind," +
                    "e.IsFree, " +
                    "f.FDate, " +
                    "mp.DName, " +
                    "d.ToothKind, " +
                    "d.TPosition, " +
                    "d.Color, " +
                    "d.Price, " +
                    "b.MName, " +
                    "b.MCount, " +
                    "p.FName," +
                    "bl.Start," +
                    "e.MQuality " +
                    " ORDER BY e.id, d.toothkind";

                // The WHERE clause pages by order id. The innermost subquery takes the first
                // (pageNow - 1) * eachRecords ids, and the middle one takes the next eachRecords
                // ids outside that set. Both sort by e.id and both apply sqlConditionStr, which
                // must start with AND because in the middle subquery it follows the NOT IN
                // parenthesis. Example: pageNow 3 with eachRecords 20 skips 40 ids and keeps 20.
                // pageNow 1 gives TOP 0, so NOT IN excludes nothing, and pageNow must be at least
                // 1.
                cmd.CommandText = sqlCommand;
                cmd.Connection = con;
                // Cleared first because cmd is shared across methods. Only @country is bound as a
                // parameter; the condition text is spliced into the SQL itself.
                cmd.Parameters.Clear();
                // A null country binds an empty string instead. Whatever countryp row matches
                // supplies the foreign name, and ISNULL turns a miss into ''.
                cmd.Parameters.AddWithValue("@country", country ?? "");
                rd = cmd.ExecuteReader();
                // Cleared again right after execution, so methods such as getOrderCount, which run
                // cmd without clearing it, don't carry @country along.
                cmd.Parameters.Clear();
                // The o-prefixed values describe the order still being built, and product,
                // productPosition and the rest describe the product group still being built. Both
                // hold data from earlier rows that has not been emitted yet.
                string oid = "", ono = "",  ocno = "", oarea = "", 
                    ohospital = "", odoctor = "", opatient = "";
                // The DateTime values are left unassigned. They are only read inside the rd.Read()
                // branch, after the first row has filled them, which satisfies C# definite
                // assignment.
                DateTime oacceptdate;
                int ofinished = 0, osendstate = 0;
                double osub = 0, opriced = 0;
                string osalesman = "", opaiddate = "";
                DateTime odeliverdate;
                string oboxno = "", odept = "";
                DateTime ofinishdate, osenddate;
                string oremark = "", otype = "", otryInType = "", otryInState = "",
                    oisFree = "", oredoKind = "";
                string product = "", productForeignName = "", productPosition = "", 
                    lostToothPosition = "", productColor = "";
                double productPrice = 0;
                string material = "";
                double materialCount = 0;


                // 生成orderDetail对象关联的ArrayList Array
                ArrayList productsArr = new ArrayList();
                // The cm_ values hold the row just read, so it can be compared with the pending
                // order and product before those values are overwritten.
                string cm_id = "";
                string cm_ono = "", cm_ocno = "", cm_oarea = "", 
                    cm_ohospital = "", cm_odoctor = "", cm_opatient = "";
                DateTime cm_oacceptdate;
                int cm_ofinished = 0, cm_osendstate = 0;
                double cm_osub = 0, cm_opriced = 0;
                string cm_osalesman = "", cm_opaiddate = "";
                DateTime cm_odeliverdate;
                string cm_oboxno = "", cm_odept = "";
                DateTime cm_ofinishdate, cm_osenddate;
                string cm_oremark = "", cm_otype = "", cm_otryInType = "", cm_otryInState = "",
                    cm_oisFree = "", cm_oredoKind = "";
                string cm_product = "", cm_productForeignName = "", cm_productPosition = "", 
                    cm_lostToothPosition = "", cm_productColor = "";
                double cm_productPrice = 0;
                string cm_material = "";
                double cm_materialCount = 0;
                // The first row seeds the pending order and product. With no rows, the else branch
                // below writes to the console and the empty list is returned.
                if (rd.Read())
                {
                    // 首行赋值
                    oid = rd["id"].ToString();
                    ono = rd["orderno"].ToString();
                    ocno = rd["ordercustomerno"].ToString();
                    oarea = rd["orderarea"].ToString();
                    ohospital = rd["orderhospital"].ToString();
                    odoctor = rd["orderdoctor"].ToString();
                    opatient = rd["orderpatient"].ToString();
                    // The cast needs a DateTime value in the column. The ISNULL wrapping in the
                    // SQL keeps DBNull out of the date columns read this way.
                    oacceptdate = (DateTime)rd["orderacceptdate"];
                    ofinished = int.Parse(rd["orderfinished"].ToString());
                    osendstate = int.Parse(rd["orderSendState"].ToString());
                    osub += double.Parse(rd["ordersub"].ToString());
                    opriced = double.Parse(rd["orderpriced"].ToString());
                    osalesman = rd["ordersalesman"].ToString();
                    // f.fdate is not wrapped in ISNULL, so it is read only as text. A missing
                    // finance row gives DBNull, whose ToString is an empty string.
                    opaiddate = rd["orderpaiddate"].ToString();
                    odeliverdate = (DateTime)rd["orderdeliverdate"];
                    oboxno = rd["orderboxno"].ToString();
                    odept = rd["orderdept"].ToString();
                    ofinishdate = (DateTime)rd["orderfinishdate"];
                    osenddate = (DateTime)rd["ordersendtime"];
                    oremark = rd["orderremark"].ToString();
                    otype = rd["ordertype"].ToString();
                    otryInType = rd["ordertryintype"].ToString();
                    otryInState = rd["ordertryinstate"].ToString();
                    oisFree = rd["orderisfree"].ToString();
                    oredoKind = rd["orderredokind"].ToString();
                    product = rd["product"].ToString();
                    productForeignName = rd["productForeignName"].ToString();
                    productPosition = rd["productposition"].ToString();
                    // Holds bl.start, or 0 when the tooth has no kind-1 bridgeandlost row at the
                    // same position. As a result, every tooth contributes one entry to the joined
                    // position text.
                    lostToothPosition = rd["lostToothPosition"].ToString();
                    productColor = rd["productcolor"].ToString();
                    productPrice = double.Parse(rd["productprice"].ToString());
                    material = rd["material"].ToString();
                    materialCount = double.Parse(rd["materialcount"].ToString());

                    // Each further row does one of three things. With the same order and product,
                    // it extends the pending product. With the same order and a new product, it
                    // closes the pending product and opens a new one. With a new order, it closes
                    // both and opens fresh ones. The sort by id and product guarantees each group
                    // arrives as one consecutive run.
                    while (rd.Read())
                    {
                        // 取出临时值, 并判断是否为同一订单号
                        cm_id = "";
                        cm_ono = ""; cm_ocno = ""; cm_oarea = "";
                        cm_ohospital = ""; cm_odoctor = ""; cm_opatient = "";
                        cm_ofinished = 0; cm_osendstate = 0;
                        cm_osub = 0; cm_opriced = 0;
                        cm_osalesman = ""; cm_opaiddate = "";
                        cm_oboxno = ""; cm_odept = "";
                        cm_oremark = ""; cm_otype = ""; 
                        cm_otryInType = ""; cm_otryInState = "";
                        cm_oisFree = ""; cm_oredoKind = "";
                        cm_product = ""; cm_productForeignName = ""; 
                        cm_productPosition = "";
                        cm_lostToothPosition = ""; cm_productColor = "";
                        cm_productPrice = 0;
                        cm_material = "";
                        cm_materialCount = 0;
                        // 临时赋值
                        cm_id = rd["id"].ToString();
                        cm_ono = rd["orderno"].ToString();
                        cm_ocno = rd["ordercustomerno"].ToString();
                        cm_oarea = rd["orderarea"].ToString();
                        cm_ohospital = rd["orderhospital"].ToString();
                        cm_odoctor = rd["orderdoctor"].ToString();
                        cm_opatient = rd["orderpatient"].ToString();
                        cm_oacceptdate = (DateTime)rd["orderacceptdate"];
                        cm_ofinished = int.Parse(rd["orderfinished"].ToString());
                        cm_osendstate = int.Parse(rd["orderSendState"].ToString());
                        cm_osub = double.Parse(rd["ordersub"].ToString());
                        cm_opriced = double.Parse(rd["orderpriced"].ToString());
                        cm_osalesman = rd["ordersalesman"].ToString();
                        cm_opaiddate = rd["orderpaiddate"].ToString();
                        cm_odeliverdate = (DateTime)rd["orderdeliverdate"];
                        cm_oboxno = rd["orderboxno"].ToString();
                        cm_odept = rd["orderdept"].ToString();
                        cm_ofinishdate = (DateTime)rd["orderfinishdate"];
                        cm_osenddate = (DateTime)rd["ordersendtime"];
                        cm_oremark = rd["orderremark"].ToString();
                        cm_otype = rd["ordertype"].ToString();
                        cm_otryInType = rd["ordertryintype"].ToString();
                        cm_otryInState = rd["ordertryinstate"].ToString();
                        cm_oisFree = rd["orderisfree"].ToString();
                        cm_oredoKind = rd["orderredokind"].ToString();
                        cm_product = rd["product"].ToString();
                        cm_productForeignName = rd["productForeignName"].ToString();
                        cm_productPosition = rd["productposition"].ToString();
                        cm_lostToothPosition = rd["lostToothPosition"].ToString();
                        cm_productColor = rd["productcolor"].ToString();
                        cm_productPrice = double.Parse(rd["productprice"].ToString());
                        cm_material = rd["material"].ToString();
                        cm_materialCount = double.Parse(rd["materialcount"].ToString());
                        // 和临时值比较                    
                        if (cm_id == oid)
                        {
                            // For the same product, positions are joined with '/'. Example:
                            // product A at positions 11, 12 and 13, where only 12 has a lost-tooth
                            // record, gives TNo "11/12/13" and lost positions "0/12/0". Color,
                            // price and material keep the values from the group's first row.
                            if (cm_product == product)
                            {
                                productPosition = productPosition + "/" + cm_productPosition;
                                lostToothPosition = lostToothPosition + "/" + cm_lostToothPosition;
                            }
                            else
                            {
                                // The pending product is complete and becomes a ProductDetail. It
                                // carries its first row's color, price and material along with the
                                // joined position text.
                                ProductDetail pd = new ProductDetail();
                                pd.setTName(product);
                                pd.setProductForeignName(productForeignName);
                                pd.setTNo(productPosition);
                                pd.setLostTeethPosition(lostToothPosition);
                                pd.setTColor(productColor);
                                pd.setProductPrice(productPrice);
                                pd.setTMaterialName(material);
                                pd.setTMCount(materialCount);
                                // 获取信息板数
                                string postCount = getPostCount(oid, product);                            
                                pd.setPostCount(postCount);
                                pd.setTAmount(double.Parse(postCount) * productPrice);
                                productsArr.Add(pd);


                                // 替换值                            
                                product = cm_product;
                                productForeignName = cm_productForeignName;
                                productPosition = cm_productPosition;
                                lostToothPosition = cm_lostToothPosition;
                                productColor = cm_productColor;
                                productPrice = cm_productPrice;
                                material = cm_material;
                                materialCount = cm_materialCount;
                            }                        
                        }
                        else
                        {
                            // A new id has appeared. The pending product is first closed the same
                            // way as in the branch above; then the pending order is built around
                            // productsArr, added to the result, and replaced by the current row.
                            OrderDetail od = new OrderDetail();
                            ProductDetail pd = new ProductDetail();
                            pd.setTName(product);
                            pd.setProductForeignName(productForeignName);
                            pd.setTNo(productPosition);
                            pd.setLostTeethPosition(lostToothPosition);
                            pd.setTColor(productColor);
                            pd.setProductPrice(productPrice);
                            pd.setTMaterialName(material);
                            pd.setTMCount(materialCount);
                            // 获取信息板数
                            string postCount = getPostCount(oid, product);
                            pd.setPostCount(postCount);
                            pd.setTAmount(double.Parse(postCount) * productPrice);
                            productsArr.Add(pd);
 
                            // 生成orderDetail
                            od.setOrderId(oid);
                            od.setOrderNo(ono);
                            od.setOrderCustomerNo(ocno);
                            od.setOrderArea(oarea);
                            od.setOrderHospital(ohospital);
                            od.setOrderDoctor(odoctor);
                            od.setOrderPatient(opatient);
                            od.setOrderAcceptTime(oacceptdate);
                            od.setOrderFinished(ofinished);
                            od.setOrderSendState(osendstate);
                            // sub is an order column repeated on every row, so the value kept is
                            // the one from the order's first row.
                            od.setOrderSub(osub);
                            od.setOrderPriced(opriced);
                            od.setOrderSalesman(osalesman);
                            od.setOrderPaidDay(opaiddate);
                            od.setOrderDeliverDay(odeliverdate);
                            od.setOrderBoxNO(oboxno);
                            od.setOrderDept(odept);
                            od.setOrderFinishDate(ofinishdate);
                            od.setOrderSendDate(osenddate);
                            od.setOrderRemark(oremark);
                            od.setOrderType(otype);
                            od.setOrderTryInType(otryInType);
                            od.setOrderTryInState(otryInState);
                            od.setOrderIsFree(oisFree);
                            od.setOrderRedoKind(oredoKind);
                            od.setOrderProductArr(productsArr);

                            // 添加到orderInfoArr
                            orderInfoArr.Add(od);

                            // 替换值
                            oid = cm_id;
                            ono = cm_ono;
                            ocno = cm_ocno;
                            oarea = cm_oarea;
                            ohospital = cm_ohospital;
                            odoctor = cm_odoctor;
                            opatient = cm_opatient;
                            oacceptdate = cm_oacceptdate;
                            ofinished = cm_ofinished;
                            osendstate = cm_osendstate;
                            osub = cm_osub;
                            opriced = cm_opriced;
                            osalesman = cm_osalesman;
                            opaiddate = cm_opaiddate;
                            odeliverdate = cm_odeliverdate;
                            oboxno = cm_oboxno;
                            odept = cm_odept;
                            ofinishdate = cm_ofinishdate;
                            osenddate = cm_osenddate;
                            oremark = cm_oremark;
                            otype = cm_otype;
                            otryInType = cm_otryInType;
                            otryInState = cm_otryInState;
                            oisFree = cm_oisFree;
                            oredoKind = cm_oredoKind;
                            product = cm_product;
                            productForeignName = cm_productForeignName;
                            productPosition = cm_productPosition;
                            lostToothPosition = cm_lostToothPosition;
                            productColor = cm_productColor;
                            productPrice = cm_productPrice;
                            material = cm_material;
                            materialCount = cm_materialCount;

                            // 重置orderDetail对象关联的ArrayList Array
                            productsArr = new ArrayList();
                        }
                    }

                    // The loop only emits a group when it sees a different id, so the last order
                    // and its last product are still pending here. Without this block, every page
                    // would lose its final order.
                    OrderDetail detail = new OrderDetail();
                    ProductDetail pd1 = new ProductDetail();
                    pd1.setTName(product);
                    pd1.setProductForeignName(productForeignName);
                    pd1.setTNo(productPosition);
                    pd1.setLostTeethPosition(lostToothPosition);
                    pd1.setTColor(productColor);
                    pd1.setProductPrice(productPrice);
                    pd1.setTMaterialName(material);
                    pd1.setTMCount(materialCount);
                    // 获取信息板数
                    string postCount1 = getPostCount(oid, product);
                    pd1.setPostCount(postCount1);
                    pd1.setTAmount(double.Parse(postCount1) * productPrice);
                    productsArr.Add(pd1);
 
                    detail.setOrderId(oid);
                    detail.setOrderNo(ono);
                    detail.setOrderCustomerNo(ocno);
                    detail.setOrderArea(oarea);
                    detail.setOrderHospital(ohospital);
                    detail.setOrderDoctor(odoctor);
                    detail.setOrderPatient(opatient);
                    detail.setOrderAcceptTime(oacceptdate);
                    detail.setOrderFinished(ofinished);
                    detail.setOrderSendState(osendstate);
                    detail.setOrderSub(osub);
                    detail.setOrderPriced(opriced);
                    detail.setOrderSalesman(osalesman);
                    detail.setOrderPaidDay(opaiddate);
                    detail.setOrderDeliverDay(odeliverdate);
                    detail.setOrderBoxNO(oboxno);
                    detail.setOrderDept(odept);
                    detail.setOrderFinishDate(ofinishdate);
                    detail.setOrderSendDate(osenddate);
                    detail.setOrderRemark(oremark);
                    detail.setOrderType(otype);
                    detail.setOrderTryInType(otryInType);
                    detail.setOrderTryInState(otryInState);
                    detail.setOrderIsFree(oisFree);
                    detail.setOrderRedoKind(oredoKind);
                    detail.setOrderProductArr(productsArr);
                    orderInfoArr.Add(detail);
                }
                else
                {
                    // No row matched the page or the condition. Nothing is added, and the empty
                    // list is returned.
                    Console.WriteLine("not exist");
                }
                // The reader is closed before finally closes con. This releases the result set
                // while the connection is still open.
                rd.Close();
            }
            catch (Exception ex)
            {
                // Errors from the query, the casts or the parsing are handed to CurrentException.
                // If that call returns, the orders collected before the failure are returned.
                CurrentException.throwsSelectException(ex);
            }
            finally
            {
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
            }
            return orderInfoArr;
        }

        /// <summary>
        /// 获取某条记录
        /// </summary>
        /// <param name="addSqlCondition">sql查询条件</param>
        /// <param name="country">国家</param>
        /// <returns>返回满足条件的第一张订单</returns>
        public OrderDetail selectOrderInfo(string addSqlCondition, string country)
        {
            // Returned with only default values when no row matches, so callers get an object
            // rather than null.
            OrderDetail orderInfo = new OrderDetail();
            try
            {
                con.Open();

                // Uses the same columns and joins as selectOrdersInfoList but without paging:
                // every row matching addSqlCondition is selected, sorted by id and then by
                // product. addSqlCondition must begin with AND and may use the aliases e, mp and
                // h. Only the first order's rows are used below.
                string sqlCommand = "SELECT e.id, " +
                    "ISNULL(e.factureno, '') AS orderno, " +
                    "ISNULL(e.customnum, '') AS ordercustomerno, " +
                    "ISNULL(e.area, '') AS orderarea, " +
                    "ISNULL(e.hname, '') AS orderhospital, " +
                    "ISNULL(e.dname, '') AS orderdoctor, " +
                    "ISNULL(e.pname, '') AS orderpatient, " +
                    "ISNULL(e.acceptdate, '') AS orderacceptdate, " +
                    "ISNULL(e.finished, 0) AS orderfinished, " +
                    "ISNULL(e.needsend, 0) AS orderSendState, " +
                    "ISNULL(e.sub, 0.0) AS ordersub, " +
                    "ISNULL(priced, 0.0) AS orderpriced, " +
                    "ISNULL(e.sendman, '') AS ordersalesman, " +
                    "ISNULL(e.deliverdate, '') AS orderdeliverdate, " +
                    "ISNULL(e.boxno, '') AS orderboxno, " +
                    "ISNULL(e.finishdate, '') AS orderfinishdate, " +
                    "ISNULL(e.sendtime, '') AS ordersendtime, " +
                    "ISNULL(e.remark, '') AS orderRemark, " +
                    "ISNULL(prokind, '') AS orderType, " +
                    "ISNULL(mquality, '') AS ordertryintype, " +
                    "ISNULL(trystate, '') AS ordertryinstate, " +
                    "ISNULL(redokind, '') AS orderredokind, " +
                    "ISNULL(isfree, '') AS orderisfree, " +

                    "f.fdate AS orderpaiddate, " +
                    "ISNULL(mp.dname, '') AS orderdept, " +
                    "ISNULL(d.toothkind, '') AS product, " +
                    "ISNULL(d.tposition, '') AS productposition, " +
                    "ISNULL(d.color, '') AS productcolor, " +
                    "ISNULL(price, 0.0) AS productprice, " +
                    "ISNULL(b.mname, '') AS material, " +
                    "ISNULL(b.mcount, 0) AS materialcount, " +
                    "ISNULL(p.fname, '') AS productForeignName, " +
                    "ISNULL(bl.start, 0) AS lostToothPosition " +
                    " FROM mechanic e " +
                    "LEFT JOIN mdetail d " +
                    "ON e.id = d.mid " +
                    "LEFT JOIN countryp p ON p.pname = d.toothkind AND p.cname = @country " +
                    "LEFT JOIN mfinance f " +
                    "ON e.id = f.mid " +
                    "LEFT JOIN mprocedure mp " +
                    "ON e.id = mp.mid AND isfinished = 0 " +
                    "LEFT JOIN binmaterial b " +
                    "ON e.id = b.mid AND d.toothkind = b.proname " +
                    "LEFT JOIN bridgeandlost bl " +
                    "ON bl.mid = e.id AND bl.kind = 1 AND bl.start = d.tposition AND bl.proname = d.toothkind " +
                    "LEFT JOIN hospital h ON h.name = e.hname " +
                    " WHERE 1 = 1 " + addSqlCondition +
                    "ORDER BY e.id, d.toothkind";

                cmd.CommandText = sqlCommand;
                cmd.Connection = con;
                cmd.Parameters.Clear();
                cmd.Parameters.AddWithValue("@country", country ?? "");
                // @country was cleared and bound just above and is cleared again right after
                // executing, which keeps the shared cmd free of parameters for methods that don't
                // clear it.
                rd = cmd.ExecuteReader();
                cmd.Parameters.Clear();
                string oid = "", ono = "", ocno = "", oarea = "",
                    ohospital = "", odoctor = "", opatient = "";
                DateTime oacceptdate;
                int ofinished = 0, osendstate = 0;
                double osub = 0, opriced = 0;
                string osalesman = "", opaiddate = "";
                DateTime odeliverdate;
                string oboxno = "", odept = "";
                DateTime ofinishdate, osenddate;
                string oremark = "", otype = "", otryInType = "", otryInState = "",
                    oisFree = "", oredoKind = "";
                string product = "", productForeignName = "", productPosition = "",
                    lostToothPosition = "", productColor = "";
                double productPrice = 0;
                string material = "";
                double materialCount = 0;


                // 生成orderDetail对象关联的ArrayList Array
                ArrayList productsArr = new ArrayList();
                 
                // The first row decides which order is returned. Its order-level fields are read
                // once here and never read again from later rows.
                if (rd.Read())
                {
                    // 临时赋值
                     oid= rd["id"].ToString();
                    ono= rd["orderno"].ToString();
                     ocno= rd["ordercustomerno"].ToString();
                    oarea = rd["orderarea"].ToString();
                     ohospital= rd["orderhospital"].ToString();
                    odoctor= rd["orderdoctor"].ToString();
                     opatient= rd["orderpatient"].ToString();
                    oacceptdate = (DateTime)rd["orderacceptdate"];
                     ofinished= int.Parse(rd["orderfinished"].ToString());
                    osendstate = int.Parse(rd["orderSendState"].ToString());
                     osub= double.Parse(rd["ordersub"].ToString());
                    opriced = double.Parse(rd["orderpriced"].ToString());
                     osalesman= rd["ordersalesman"].ToString();
                    opaiddate = rd["orderpaiddate"].ToString();
                    odeliverdate = (DateTime)rd["orderdeliverdate"];
                     oboxno= rd["orderboxno"].ToString();
                    odept = rd["orderdept"].ToString();
                    ofinishdate = (DateTime)rd["orderfinishdate"];
                    osenddate = (DateTime)rd["ordersendtime"];
                     oremark = rd["orderremark"].ToString();
                    otype = rd["ordertype"].ToString();
                    otryInType = rd["ordertryintype"].ToString();
                    otryInState = rd["ordertryinstate"].ToString();
                    oisFree = rd["orderisfree"].ToString();
                    oredoKind = rd["orderredokind"].ToString();
                     product = rd["product"].ToString();
                    productForeignName = rd["productForeignName"].ToString();
                   productPosition=rd["productposition"].ToString();
                    lostToothPosition = rd["lostToothPosition"].ToString();
                    productColor = rd["productcolor"].ToString();
                    productPrice = double.Parse(rd["productprice"].ToString());
                    material = rd["material"].ToString();
                    materialCount = double.Parse(rd["materialcount"].ToString());

                    // 和临时值比较  
                    while (rd.Read())
                    {
                    // 取出临时值, 并判断是否为同一订单号
                    String  cm_id="";
                    string cm_product = "", cm_productForeignName = "", cm_productPosition = "",
                        cm_lostToothPosition = "", cm_productColor = "";
                    double cm_productPrice = 0;
                    string cm_material = "";
                    double cm_materialCount = 0;
                    // 临时赋值
                     cm_id = rd["id"].ToString();
                    cm_product = rd["product"].ToString();
                    cm_productForeignName = rd["productForeignName"].ToString();
                    cm_productPosition = rd["productposition"].ToString();
                    cm_lostToothPosition = rd["lostToothPosition"].ToString();
                    cm_productColor = rd["productcolor"].ToString();
                    cm_productPrice = double.Parse(rd["productprice"].ToString());
                    cm_material = rd["material"].ToString();
                    cm_materialCount = double.Parse(rd["materialcount"].ToString());
                   
                        // Ids are sorted, so the first different id marks the end of this order's
                        // rows.
                        if (cm_id != oid)
                        {
                           break;
                        }
                        // Merges the same way as the list builders. Consecutive rows of one
                        // product join their positions and lost-tooth positions with '/', such as
                        // "11/12" and "0/0".
                        if (cm_product == product)
                        {
                            productPosition = productPosition + "/" + cm_productPosition;
                            lostToothPosition = lostToothPosition + "/" + cm_lostToothPosition;
                        }
                        else
                        {
                            // The product changed within the order. The pending group becomes a
                            // ProductDetail, priced with getPostCount's count times the group's
                            // first-row price.
                            ProductDetail pd = new ProductDetail();
                            pd.setTName(product);
                            pd.setProductForeignName(productForeignName);
                            pd.setTNo(productPosition);
                            pd.setLostTeethPosition(lostToothPosition);
                            pd.setTColor(productColor);
                            pd.setProductPrice(productPrice);
                            pd.setTMaterialName(material);
                            pd.setTMCount(materialCount);
                            // 获取信息板数
                            string postCount = getPostCount(oid, product);
                            pd.setPostCount(postCount);
                            pd.setTAmount(double.Parse(postCount) * productPrice);
                            productsArr.Add(pd);


                            // 替换值                            
                            product = cm_product;
                            productForeignName = cm_productForeignName;
                            productPosition = cm_productPosition;
                            lostToothPosition = cm_lostToothPosition;
                            productColor = cm_productColor;
                            productPrice = cm_productPrice;
                            material = cm_material;
                            materialCount = cm_materialCount;
                        }
                    }

                    // The last pending product is added here whether the loop ended by break or by
                    // running out of rows. Then the order fields are filled.
                    ProductDetail pd1 = new ProductDetail();
                    pd1.setTName(product);
                    pd1.setProductForeignName(productForeignName);
                    pd1.setTNo(productPosition);
                    pd1.setLostTeethPosition(lostToothPosition);
                    pd1.setTColor(productColor);
                    pd1.setProductPrice(productPrice);
                    pd1.setTMaterialName(material);
                    pd1.setTMCount(materialCount);
                    // 获取信息板数
                    string postCount1 = getPostCount(oid, product);
                    pd1.setPostCount(postCount1);
                    pd1.setTAmount(double.Parse(postCount1) * productPrice);
                    productsArr.Add(pd1);
 
                    orderInfo.setOrderId(oid);
                    orderInfo.setOrderNo(ono);
                    orderInfo.setOrderCustomerNo(ocno);
                    orderInfo.setOrderArea(oarea);
                    orderInfo.setOrderHospital(ohospital);
                    orderInfo.setOrderDoctor(odoctor);
                    orderInfo.setOrderPatient(opatient);
                    orderInfo.setOrderAcceptTime(oacceptdate);
                    orderInfo.setOrderFinished(ofinished);
                    orderInfo.setOrderSendState(osendstate);
                    orderInfo.setOrderSub(osub);
                    orderInfo.setOrderPriced(opriced);
                    orderInfo.setOrderSalesman(osalesman);
                    orderInfo.setOrderPaidDay(opaiddate);
                    orderInfo.setOrderDeliverDay(odeliverdate);
                    orderInfo.setOrderBoxNO(oboxno);
                    orderInfo.setOrderDept(odept);
                    orderInfo.setOrderFinishDate(ofinishdate);
                    orderInfo.setOrderSendDate(osenddate);
                    orderInfo.setOrderRemark(oremark);
                    orderInfo.setOrderType(otype);
                    orderInfo.setOrderTryInType(otryInType);
                    orderInfo.setOrderTryInState(otryInState);
                    orderInfo.setOrderIsFree(oisFree);
                    orderInfo.setOrderRedoKind(oredoKind);
                    orderInfo.setOrderProductArr(productsArr);
 
                
            }
            else
            {
                // No row matched. orderInfo keeps its defaults and is returned as is.
                Console.WriteLine("not exist");
            }
            rd.Close();
        }
            catch (Exception ex)
                {
                    // If CurrentException returns instead of throwing, orderInfo is returned in
                    // whatever state it reached.
                    CurrentException.throwsSelectException(ex);
                }
                finally
                {
                    if (con.State == ConnectionState.Open)
                    {
                        con.Close();
                    }
                }
            return orderInfo;
        }

        /// <summary>
        /// Builds the same kind of OrderDetail list as selectOrdersInfoList, but for every order
        /// matching sqlConditionStr with no paging. It doesn't select needsend, so
        /// setOrderSendState is never called on these details.
        /// </summary>
        public ArrayList selectExportOrdersInfoList(string sqlConditionStr, string country)
        {
            ArrayList orderInfoArr = new ArrayList();
            try
            {
                con.Open();

                // Uses the same joins and ordering as the paged query. sqlConditionStr must start
                // with AND and may use e, mp and h; hospital h contributes no selected column, so
                // it matters only to the condition.
                string sqlCommand = "SELECT e.id, " +
                    "ISNULL(e.factureno, '') AS orderno, " +
                    "ISNULL(e.customnum, '') AS ordercustomerno, " +
                    "ISNULL(e.area, '') AS orderarea, " +
                    "ISNULL(e.hname, '') AS orderhospital, " +
                    "ISNULL(e.dname, '') AS orderdoctor, " +
                    "ISNULL(e.pname, '') AS orderpatient, " +
                    "ISNULL(e.acceptdate, '') AS orderacceptdate, " +
                    "ISNULL(e.finished, 0) AS orderfinished, " +
                    "ISNULL(e.sub, 0.0) AS ordersub, " +
                    "ISNULL(priced, 0.0) AS orderpriced, " +
                    "ISNULL(e.sendman, '') AS ordersalesman, " +
                    "ISNULL(e.deliverdate, '') AS orderdeliverdate, " +
                    "ISNULL(e.boxno, '') AS orderboxno, " +
                    "ISNULL(e.finishdate, '') AS orderfinishdate, " +
                    "ISNULL(e.sendtime, '') AS ordersendtime, " +
                    "ISNULL(e.remark, '') AS orderRemark, " +
                    "ISNULL(prokind, '') AS orderType, " +
                    "ISNULL(mquality, '') AS ordertryintype, " +
                    "ISNULL(trystate, '') AS ordertryinstate, " +
                    "ISNULL(redokind, '') AS orderredokind, " +
                    "ISNULL(isfree, '') AS orderisfree, " +

                    "f.fdate AS orderpaiddate, " +
                    "ISNULL(mp.dname, '') AS orderdept, " +
                    "ISNULL(d.toothkind, '') AS product, " +
                    "ISNULL(d.tposition, '') AS productposition, " +
                    "ISNULL(d.color, '') AS productcolor, " +
                    "ISNULL(price, 0.0) AS productprice, " +
                    "ISNULL(b.mname, '') AS material, " +
                    "ISNULL(b.mcount, 0) AS materialcount, " +
                    "ISNULL(p.fname, '') AS productForeignName, " +
                    "ISNULL(bl.start, 0) AS lostToothPosition " +
                    "FROM mechanic e " +
                    "LEFT JOIN mdetail d " +
                    "ON e.id = d.mid " +
                    "LEFT JOIN countryp p ON p.pname = d.toothkind AND p.cname = @country " +
                    "LEFT JOIN mfinance f " +
                    "ON e.id = f.mid " +
                    "LEFT JOIN mprocedure mp " +
                    "ON e.id = mp.mid AND isfinished = 0 " +
                    "LEFT JOIN binmaterial b " +
                    "ON e.id = b.mid AND d.toothkind = b.proname " +
                    "LEFT JOIN bridgeandlost bl " +
                    "ON bl.mid = e.id AND bl.kind = 1 AND bl.start = d.tposition AND bl.proname = d.toothkind " +
                    " LEFT JOIN hospital h ON h.name = e.hname " +
                    "WHERE 1 = 1 " + sqlConditionStr +
                    " ORDER BY e.id, d.toothkind";

                cmd.CommandText = sqlCommand;
                cmd.Connection = con;
                // cmd is shared, so leftover parameters are removed before @country is bound. A
                // null country binds an empty string.
                cmd.Parameters.Clear();
                cmd.Parameters.AddWithValue("@country", country ?? "");
                rd = cmd.ExecuteReader();
                // Cleared again once the reader exists, so later unparameterized commands on cmd
                // run without @country.
                cmd.Parameters.Clear();
                // These pending-order values have no send state, unlike those in
                // selectOrdersInfoList, because the SQL doesn't return that column.
                string oid = "", ono = "", ocno = "", oarea = "",
                    ohospital = "", odoctor = "", opatient = "";
                DateTime oacceptdate;
                int ofinished = 0;
                double osub = 0, opriced = 0;
                string osalesman = "", opaiddate = "";
                DateTime odeliverdate;
                string oboxno = "", odept = "";
                DateTime ofinishdate, osenddate;
                string oremark = "", otype = "", otryInType = "", otryInState = "",
                    oisFree = "", oredoKind = "";
                string product = "", productForeignName = "", productPosition = "",
                    lostToothPosition = "", productColor = "";
                double productPrice = 0;
                string material = "";
                double materialCount = 0;


                // # 生成orderDetail对象关联的ArrayList Array
                ArrayList productsArr = new ArrayList();
                string cm_id = "";
                string cm_ono = "", cm_ocno = "", cm_oarea = "",
                    cm_ohospital = "", cm_odoctor = "", cm_opatient = "";
                DateTime cm_oacceptdate;
                int cm_ofinished = 0;
                double cm_osub = 0, cm_opriced = 0;
                string cm_osalesman = "", cm_opaiddate = "";
                DateTime cm_odeliverdate;
                string cm_oboxno = "", cm_odept = "";
                DateTime cm_ofinishdate, cm_osenddate;
                string cm_oremark = "", cm_otype = "", cm_otryInType = "", cm_otryInState = "",
                    cm_oisFree = "", cm_oredoKind = "";
                string cm_product = "", cm_productForeignName = "", cm_productPosition = "",
                    cm_lostToothPosition = "", cm_productColor = "";
                double cm_productPrice = 0;
                string cm_material = "";
                double cm_materialCount = 0;
                // The first row seeds the pending order and product. With no rows, the method
                // writes to the console and returns the empty list.
                if (rd.Read())
                {
                    // 首行赋值
                    oid = rd["id"].ToString();
                    ono = rd["orderno"].ToString();
                    ocno = rd["ordercustomerno"].ToString();
                    oarea = rd["orderarea"].ToString();
                    ohospital = rd["orderhospital"].ToString();
                    odoctor = rd["orderdoctor"].ToString();
                    opatient = rd["orderpatient"].ToString();
                    oacceptdate = (DateTime)rd["orderacceptdate"];
                    ofinished = int.Parse(rd["orderfinished"].ToString());
                    osub = double.Parse(rd["ordersub"].ToString());
                    opriced = double.Parse(rd["orderpriced"].ToString());
                    osalesman = rd["ordersalesman"].ToString();
                    opaiddate = rd["orderpaiddate"].ToString();
                    odeliverdate = (DateTime)rd["orderdeliverdate"];
                    oboxno = rd["orderboxno"].ToString();
                    odept = rd["orderdept"].ToString();
                    ofinishdate = (DateTime)rd["orderfinishdate"];
                    osenddate = (DateTime)rd["ordersendtime"];
                    oremark = rd["orderremark"].ToString();
                    otype = rd["ordertype"].ToString();
                    otryInType = rd["ordertryintype"].ToString();
                    otryInState = rd["ordertryinstate"].ToString();
                    oisFree = rd["orderisfree"].ToString();
                    oredoKind = rd["orderredokind"].ToString();
                    product = rd["product"].ToString();
                    productForeignName = rd["productForeignName"].ToString();
                    productPosition = rd["productposition"].ToString();
                    lostToothPosition = rd["lostToothPosition"].ToString();
                    productColor = rd["productcolor"].ToString();
                    productPrice = double.Parse(rd["productprice"].ToString());
                    material = rd["material"].ToString();
                    materialCount = double.Parse(rd["materialcount"].ToString());

                    // Uses the same three-way grouping as the paged builder. A row either extends
                    // the pending product, closes it and opens another in the same order, or
                    // closes both product and order when the id changes.
                    while (rd.Read())
                    {
                        // 取出临时值, 并判断是否为同一订单号
                        cm_id = "";
                        cm_ono = ""; cm_ocno = ""; cm_oarea = "";
                        cm_ohospital = ""; cm_odoctor = ""; cm_opatient = "";
                        cm_ofinished = 0;
                        cm_osub = 0; cm_opriced = 0;
                        cm_osalesman = ""; cm_opaiddate = "";
                        cm_oboxno = ""; cm_odept = "";
                        cm_oremark = ""; cm_otype = "";
                        cm_otryInType = ""; cm_otryInState = "";
                        cm_oisFree = ""; cm_oredoKind = "";
                        cm_product = ""; cm_productForeignName = "";
                        cm_productPosition = "";
                        cm_lostToothPosition = ""; cm_productColor = "";
                        cm_productPrice = 0;
                        cm_material = "";
                        cm_materialCount = 0;
                        // 临时赋值
                        cm_id = rd["id"].ToString();
                        cm_ono = rd["orderno"].ToString();
                        cm_ocno = rd["ordercustomerno"].ToString();
                        cm_oarea = rd["orderarea"].ToString();
                        cm_ohospital = rd["orderhospital"].ToString();
                        cm_odoctor = rd["orderdoctor"].ToString();
                        cm_opatient = rd["orderpatient"].ToString();
                        cm_oacceptdate = (DateTime)rd["orderacceptdate"];
                        cm_ofinished = int.Parse(rd["orderfinished"].ToString());
                        cm_osub = double.Parse(rd["ordersub"].ToString());
                        cm_opriced = double.Parse(rd["orderpriced"].ToString());
                        cm_osalesman = rd["ordersalesman"].ToString();
                        cm_opaiddate = rd["orderpaiddate"].ToString();
                        cm_odeliverdate = (DateTime)rd["orderdeliverdate"];
                        cm_oboxno = rd["orderboxno"].ToString();
                        cm_odept = rd["orderdept"].ToString();
                        cm_ofinishdate = (DateTime)rd["orderfinishdate"];
                        cm_osenddate = (DateTime)rd["ordersendtime"];
                        cm_oremark = rd["orderremark"].ToString();
                        cm_otype = rd["ordertype"].ToString();
                        cm_otryInType = rd["ordertryintype"].ToString();
                        cm_otryInState = rd["ordertryinstate"].ToString();
                        cm_oisFree = rd["orderisfree"].ToString();
                        cm_oredoKind = rd["orderredokind"].ToString();
                        cm_product = rd["product"].ToString();
                        cm_productForeignName = rd["productForeignName"].ToString();
                        cm_productPosition = rd["productposition"].ToString();
                        cm_lostToothPosition = rd["lostToothPosition"].ToString();
                        cm_productColor = rd["productcolor"].ToString();
                        cm_productPrice = double.Parse(rd["productprice"].ToString());
                        cm_material = rd["material"].ToString();
                        cm_materialCount = double.Parse(rd["materialcount"].ToString());
                        // 和临时值比较                    
                        if (cm_id == oid)
                        {
                            // Rows of the same product join their positions with '/'. For example,
                            // positions 21 and 22 become "21/22", and two rows without lost-tooth
                            // records become "0/0".
                            if (cm_product == product)
                            {
                                productPosition = productPosition + "/" + cm_productPosition;
                                lostToothPosition = lostToothPosition + "/" + cm_lostToothPosition;
                            }
                            else
                            {
                                // The product changed, so the pending group becomes a
                                // ProductDetail. Its TAmount is the getPostCount result times the
                                // group's first-row price.
                                ProductDetail pd = new ProductDetail();
                                pd.setTName(product);
                                pd.setProductForeignName(productForeignName);
                                pd.setTNo(productPosition);
                                pd.setLostTeethPosition(lostToothPosition);
                                pd.setTColor(productColor);
                                pd.setProductPrice(productPrice);
                                pd.setTMaterialName(material);
                                pd.setTMCount(materialCount);
                                // 获取信息板数
                                string postCount = getPostCount(oid, product);
                                pd.setPostCount(postCount);
                                pd.setTAmount(double.Parse(postCount) * productPrice);
                                productsArr.Add(pd);


                                // 替换值                            
                                product = cm_product;
                                productForeignName = cm_productForeignName;
                                productPosition = cm_productPosition;
                                lostToothPosition = cm_lostToothPosition;
                                productColor = cm_productColor;
                                productPrice = cm_productPrice;
                                material = cm_material;
                                materialCount = cm_materialCount;
                            }
                        }
                        else
                        {
                            // A new id closes the pending product and then the pending order,
                            // which is added to the result before the current row opens the next
                            // order.
                            OrderDetail od = new OrderDetail();
                            ProductDetail pd = new ProductDetail();
                            pd.setTName(product);
                            pd.setProductForeignName(productForeignName);
                            pd.setTNo(productPosition);
                            pd.setLostTeethPosition(lostToothPosition);
                            pd.setTColor(productColor);
                            pd.setProductPrice(productPrice);
                            pd.setTMaterialName(material);
                            pd.setTMCount(materialCount);
                            // 获取信息板数
                            string postCount = getPostCount(oid, product);
                            pd.setPostCount(postCount);
                            pd.setTAmount(double.Parse(postCount) * productPrice);
                            productsArr.Add(pd);

                            // 生成orderDetail
                            od.setOrderId(oid);
                            od.setOrderNo(ono);
                            od.setOrderCustomerNo(ocno);
                            od.setOrderArea(oarea);
                            od.setOrderHospital(ohospital);
                            od.setOrderDoctor(odoctor);
                            od.setOrderPatient(opatient);
                            od.setOrderAcceptTime(oacceptdate);
                            od.setOrderFinished(ofinished);
                            od.setOrderSub(osub);
                            od.setOrderPriced(opriced);
                            od.setOrderSalesman(osalesman);
                            od.setOrderPaidDay(opaiddate);
                            od.setOrderDeliverDay(odeliverdate);
                            od.setOrderBoxNO(oboxno);
                            od.setOrderDept(odept);
                            od.setOrderFinishDate(ofinishdate);
                            od.setOrderSendDate(osenddate);
                            od.setOrderRemark(oremark);
                            od.setOrderType(otype);
                            od.setOrderTryInType(otryInType);
                            od.setOrderTryInState(otryInState);
                            od.setOrderIsFree(oisFree);
                            od.setOrderRedoKind(oredoKind);
                            od.setOrderProductArr(productsArr);

                            // 添加到orderInfoArr
                            orderInfoArr.Add(od);

                            // 替换值
                            oid = cm_id;
                            ono = cm_ono;
                            ocno = cm_ocno;
                            oarea = cm_oarea;
                            ohospital = cm_ohospital;
                            odoctor = cm_odoctor;
                            opatient = cm_opatient;
                            oacceptdate = cm_oacceptdate;
                            ofinished = cm_ofinished;
                            osub = cm_osub;
                            opriced = cm_opriced;
                            osalesman = cm_osalesman;
                            opaiddate = cm_opaiddate;
                            odeliverdate = cm_odeliverdate;
                            oboxno = cm_oboxno;
                            odept = cm_odept;
                            ofinishdate = cm_ofinishdate;
                            osenddate = cm_osenddate;
                            oremark = cm_oremark;
                            otype = cm_otype;
                            otryInType = cm_otryInType;
                            otryInState = cm_otryInState;
                            oisFree = cm_oisFree;
                            oredoKind = cm_oredoKind;
                            product = cm_product;
                            productForeignName = cm_productForeignName;
                            productPosition = cm_productPosition;
                            lostToothPosition = cm_lostToothPosition;
                            productColor = cm_productColor;
                            productPrice = cm_productPrice;
                            material = cm_material;
                            materialCount = cm_materialCount;

                            // 重置orderDetail对象关联的ArrayList Array
                            productsArr = new ArrayList();
                        }
                    }

                    // The final order is still pending when the loop ends and is emitted here.
                    // Without this block, an export would always lose its last order.
                    OrderDetail detail = new OrderDetail();
                    ProductDetail pd1 = new ProductDetail();
                    pd1.setTName(product);
                    pd1.setProductForeignName(productForeignName);
                    pd1.setTNo(productPosition);
                    pd1.setLostTeethPosition(lostToothPosition);
                    pd1.setTColor(productColor);
                    pd1.setProductPrice(productPrice);
                    pd1.setTMaterialName(material);
                    pd1.setTMCount(materialCount);
                    // 获取信息板数
                    string postCount1 = getPostCount(oid, product);
                    pd1.setPostCount(postCount1);
                    pd1.setTAmount(double.Parse(postCount1) * productPrice);
                    productsArr.Add(pd1);

                    detail.setOrderId(oid);
                    detail.setOrderNo(ono);
                    detail.setOrderCustomerNo(ocno);
                    detail.setOrderArea(oarea);
                    detail.setOrderHospital(ohospital);
                    detail.setOrderDoctor(odoctor);
                    detail.setOrderPatient(opatient);
                    detail.setOrderAcceptTime(oacceptdate);
                    detail.setOrderFinished(ofinished);
                    detail.setOrderSub(osub);
                    detail.setOrderPriced(opriced);
                    detail.setOrderSalesman(osalesman);
                    detail.setOrderPaidDay(opaiddate);
                    detail.setOrderDeliverDay(odeliverdate);
                    detail.setOrderBoxNO(oboxno);
                    detail.setOrderDept(odept);
                    detail.setOrderFinishDate(ofinishdate);
                    detail.setOrderSendDate(osenddate);
                    detail.setOrderRemark(oremark);
                    detail.setOrderType(otype);
                    detail.setOrderTryInType(otryInType);
                    detail.setOrderTryInState(otryInState);
                    detail.setOrderIsFree(oisFree);
                    detail.setOrderRedoKind(oredoKind);
                    detail.setOrderProductArr(productsArr);
                    orderInfoArr.Add(detail);
                }
                else
                {
                    // Nothing matched the condition, so the returned list stays empty.
                    Console.WriteLine("not exist");
                }
                rd.Close();
            }
            catch (Exception ex)
            {
                // If CurrentException returns, the orders collected so far are returned.
                CurrentException.throwsSelectException(ex);
            }
            finally
            {
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
            }
            return orderInfoArr;
        }

        /// <summary>
        /// 获取订单口腔定位号
        /// </summary>
        /// <param name="orderId">订单ID</param>
        /// <returns>订单口腔定位号</returns>
        public string getLostTeethPositionByOrderId(string orderId)
        {
            // Stays "" when the batch returns nothing readable or when the error handler returns.
            string lostTeethPosition = "";
            try
            {
                con.Open();

                // This T-SQL batch appends the start value and '/' for each kind-1 bridgeandlost
                // row of the order, then strips the trailing slash when the text isn't empty.
                // Example: starts 14 and 15 build "14/15/", which becomes "14/15". With no rows,
                // the text stays '' and the trim step is skipped.
                string sqlCommand = "DECLARE @lostTeethPosition Varchar(200); DECLARE @orderId Varchar(50); SET @orderId = @mid; SET @lostTeethPosition = '' SELECT @lostTeethPosition = @lostTeethPosition + CAST(start AS Varchar) + '/'  FROM bridgeandlost WHERE kind = 1 AND mid = @orderId IF LEN(@lostTeethPosition) > 0 BEGIN     SET @lostTeethPosition = SUBSTRING(@lostTeethPosition, 1, LEN(@lostTeethPosition) - 1) END SELECT @lostTeethPosition";

                cmd.CommandText = sqlCommand;
                cmd.Connection = con;
                cmd.Parameters.Clear();
                // The order id arrives as @mid and is copied into @orderId inside the batch. A
                // null id binds an empty string.
                cmd.Parameters.AddWithValue("@mid", orderId ?? "");

                rd = cmd.ExecuteReader();
                // Cleared after execution so that getOrderCount, getProdutList and the statistics
                // methods, which never clear cmd.Parameters, don't inherit @mid.
                cmd.Parameters.Clear();

             // The batch ends with a single SELECT of one value, so one Read delivers the result.
             if (rd.Read())
            {
                lostTeethPosition = rd[0].ToString();
            }
            }
            catch (Exception ex)
                {
                    // Errors go to CurrentException; if it returns, the empty default is returned.
                    CurrentException.throwsSelectException(ex);
                }
                finally
                {
                    if (con.State == ConnectionState.Open)
                    {
                        con.Close();
                    }
                }

            return lostTeethPosition;
        }

        /// <summary>
        /// 获取查询条件内所有产品的名称
        /// </summary>
        /// <param name="sqlCondition">sql查询条件</param>
        /// <returns>所有产品种类名称ArrayList容器</returns>
        public ArrayList getProdutList(string sqlCondition)
        {
            // Receives each distinct product name once, in name order.
            ArrayList productsListArr = new ArrayList();

            try
            {
                con.Open();

                // Selects the distinct product names of detail rows matching the condition, sorted
                // by name. A name's index in this list is its slot in the count and price arrays
                // of getOrderProductsCount and the getOrderStat methods, so callers should pass a
                // list built from the same condition.
                string sqlCommand = "SELECT DISTINCT toothkind " +
                        "FROM mdetail d " +
                        "LEFT JOIN mechanic e ON e.id = d.mid " +
                        "LEFT JOIN mprocedure mp ON mp.mid = e.id AND isfinished = 0 " +
                        "LEFT JOIN hospital h ON h.name = e.hname " +
                        "WHERE 1 = 1 " + sqlCondition + " ORDER BY toothkind";
                cmd.CommandText = sqlCommand;
                cmd.Connection = con;

                rd = cmd.ExecuteReader();

                while (rd.Read())
                {
                    // A NULL toothkind comes back as DBNull and is added as an empty-string entry.
                    productsListArr.Add(rd[0].ToString());
                }
            }
            catch (Exception ex)
            {
                // If the handler returns, the names read before the error are returned.
                CurrentException.throwsSelectException(ex);
            }
            finally
            {
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
            }

            return productsListArr;
        }

        /// <summary>
        /// 获取查询条件内每张订单所有产品的数量
        /// </summary>
        /// <param name="productsListArr">订单上所有产品的名称链表</param>
        /// <param name="sqlCondition">sql查询条件</param>
        /// <returns>所有订单所有产品的数量链表</returns>
        public ArrayList getOrderProductsCount(ArrayList productsListArr, string sqlCondition)
        {
            // Receives one OrderDetail per order id, holding only the id and the per-product
            // counts.
            ArrayList orderProductsCountArr = new ArrayList();

            try
            {
                con.Open();

                // Returns one row per order id and product with its number of detail rows. ORDER
                // BY e.id keeps each order's rows consecutive, which the grouping below relies on.
                string sqlCommand = "SELECT e.id AS orderID, toothkind AS product, COUNT(toothkind) AS productsCount " +
                                    "FROM mdetail d " +
                                    "LEFT JOIN mechanic e ON e.id = d.mid " +
                        "LEFT JOIN mprocedure mp ON mp.mid = e.id AND isfinished = 0 " +
                        "LEFT JOIN hospital h ON h.name = e.hname " +
                        "WHERE 1 = 1 " + sqlCondition +
                                    " GROUP BY e.id, toothkind" +
                        " ORDER BY e.id ";
                cmd.CommandText = sqlCommand;
                cmd.Connection = con;

                rd = cmd.ExecuteReader();

                // Parsed from the id text, so this method requires ids that parse as int.
                int orderId = 0;
                // Sized to the product list, so slot i counts productsListArr[i]. Products the
                // order lacks keep their slot at 0.
                int[] productsCountArr = new int[productsListArr.Count];
                

                // 初始拥有的值赋给临时值                                                 
                if (rd.Read())
                {
                    // 赋为临时值                                        
                     orderId = int.Parse(rd["orderID"].ToString());
                    // Searches linearly for the product's slot. A product missing from
                    // productsListArr is dropped. Example: with list [A, B, C], the row (5, C, 2)
                    // sets slot 2 to 2.
                    for (int i = 0; i < productsListArr.Count; i++)
                        {
                            if (rd["product"].ToString() == productsListArr[i].ToString())
                            {
                                productsCountArr[i] = int.Parse(rd["productsCount"].ToString());
                            }
                        }
                }

                // A row with the same id fills another slot of the pending array. A new id emits
                // the pending order and starts another array.
                while(rd.Read())
                {
                    // 和临时值比较
                    if(int.Parse(rd["orderID"].ToString()) == orderId)
                    {
                        // 保存值
                        for (int i = 0; i < productsListArr.Count; i++)
                        {
                            if (rd["product"].ToString() == productsListArr[i].ToString())
                            {
                                productsCountArr[i] = int.Parse(rd["productsCount"].ToString());
                                }
                            }
                    }
                    else
                    {
                        // Emits the finished order. Example: rows (5, A, 2) and (5, C, 1) against
                        // [A, B, C] give order 5 the counts [2, 0, 1].
                        OrderDetail od = new OrderDetail();
                        od.setOrderId(orderId.ToString());
                        od.setProductsCount(productsCountArr);
                        orderProductsCountArr.Add(od);

                        // 替换临时值
                            orderId = int.Parse(rd["orderID"].ToString());
                        
                        // A new zeroed array starts the next order's counts.
                        productsCountArr = new int[productsListArr.Count];
                        
                        for (int i = 0; i < productsListArr.Count; i++)
                            {
                                if (rd["product"].ToString() == productsListArr[i].ToString())
                                {
                                    productsCountArr[i] = int.Parse(rd["productsCount"].ToString());
                                    }
                                }
                                
                    }
                }

                // 加入最后一行
            OrderDetail od1 = new OrderDetail();
                        od1.setOrderId(orderId.ToString());
                        od1.setProductsCount(productsCountArr);
                        // HasRows is true whenever the query returned any row, so the pending last
                        // order is added exactly in that case. An empty result gives an empty list
                        // rather than an entry with id 0.
                        if (rd.HasRows) orderProductsCountArr.Add(od1);
            }
            catch (Exception ex)
            {
                // If the handler returns, the orders emitted before the error are returned.
                CurrentException.throwsSelectException(ex);
            }
            finally
            {
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
            }
            return orderProductsCountArr;
        }

        /// <summary>
        /// 生成地区统订单统计表
        /// </summary>
        /// <param name="productsListArr">满足查询条件的产品名链表</param>
        /// <param name="sqlCondition">sql查询条件</param>
        /// <returns>订单统计表链表</returns>
        public ArrayList getOrderStatByArea(ArrayList productsListArr, string sqlCondition)
        {
            // Receives one OrderStatDetail per area, in area order.
            ArrayList data = new ArrayList();

            try
            {
                con.Open();

                // Returns one row per area and product, with the summed price and the number of
                // detail rows. Sorting by area keeps each area's rows consecutive for the grouping
                // below.
                string sqlCommand = "SELECT " +
                    "    e.area AS area, " +
                    "    toothkind AS product, " +
                    "    SUM(d.price) AS productsPrice, " +
                    "    COUNT(toothkind) AS productsCount " +
                    "FROM mdetail d " +
                    "LEFT JOIN mechanic e ON e.id = d.mid " +
                    "LEFT JOIN mprocedure mp ON mp.mid = e.id AND isfinished = 0 " +
                        "LEFT JOIN hospital h ON h.name = e.hname " +
                    "WHERE 1 = 1 " + sqlCondition +
                    " GROUP BY e.area, toothkind" +
                    " ORDER BY e.area";

                cmd.CommandText = sqlCommand;
                cmd.Connection = con;

                rd = cmd.ExecuteReader();

                OrderStatDetail osDetail;

                string oarea = "";
                // Both arrays run parallel to productsListArr. A product with no rows in an area
                // keeps 0 in both.
                int[] productsCountArr = new int[productsListArr.Count];
                double[] productsPriceArr = new double[productsListArr.Count];
                
                // 初始拥有的值赋给临时值                                                 
                if (rd.Read())
                {
                    // 赋为临时值                                        
                    oarea = rd["area"].ToString();
                    for (int i = 0; i < productsListArr.Count; i++)
                        {
                            // Only names found in productsListArr are recorded. Example: with list
                            // [A, B], the row (North, B, 300.0, 4) sets count slot 1 to 4 and
                            // price slot 1 to 300.0.
                            if (rd["product"].ToString() == productsListArr[i].ToString())
                            {
                                productsCountArr[i] = int.Parse(rd["productsCount"].ToString());
                                productsPriceArr[i] = double.Parse(rd["productsPrice"].ToString());
                        }
                    }
                }

                while (rd.Read())
                {
                    // 和临时值比较
                    if(rd["area"].ToString() == oarea)
                    {
                        // 保存值
                        for (int i = 0; i < productsListArr.Count; i++)
                        {
                            if (rd["product"].ToString() == productsListArr[i].ToString())
                            {
                                productsCountArr[i] = int.Parse(rd["productsCount"].ToString());
                                productsPriceArr[i] = double.Parse(rd["productsPrice"].ToString());
                                }
                            }
                    }
                    else
                    {
                        // The area changed, so the pending area with its two arrays is emitted
                        // before the current row starts the next one.
                        osDetail = new OrderStatDetail();

                        // 保存链表值
                        osDetail.setArea(oarea);
                        osDetail.setProductsCount(productsCountArr);
                        osDetail.setProductsPrice(productsPriceArr);
                        data.Add(osDetail);

                        // 替换临时值
                        oarea = rd["area"].ToString();
                        // New zeroed arrays hold the next area's values.
                        productsCountArr = new int[productsListArr.Count];
                        productsPriceArr = new double[productsListArr.Count];
                        for (int i = 0; i < productsListArr.Count; i++)
                            {
                                if (rd["product"].ToString() == productsListArr[i].ToString())
                                {
                                    productsCountArr[i] = int.Parse(rd["productsCount"].ToString());
                                    productsPriceArr[i] = double.Parse(rd["productsPrice"].ToString());
                                    }
                                }

                        }

                    }

                // 加入最后一行
                   osDetail = new OrderStatDetail();

                        // 保存链表值
                        osDetail.setArea(oarea);
                        osDetail.setProductsCount(productsCountArr);
                        osDetail.setProductsPrice(productsPriceArr);
                        // The last area is still pending after the loop. It is added only when the
                        // query returned rows, so an empty result stays an empty list.
                        if (rd.HasRows) data.Add(osDetail);
            }
            catch (Exception ex)
            {
                // If the handler returns, the areas emitted before the error are returned.
                CurrentException.throwsSelectException(ex);
            }
            finally
            {
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
            }
            return data;
        }

        /// <summary>
        /// 生成医院订单统计表数据
        /// </summary>
        /// <param name="productsListArr">产品名链表</param>
        /// <param name="sqlCondition">sql查询条件</param>
        /// <returns>保存订单统计表的链表</returns>
        public ArrayList getOrderStatByHospital(ArrayList productsListArr, string sqlCondition)
        {
            // Receives one OrderStatDetail per run of rows with the same hospital name.
            ArrayList data = new ArrayList();

            try
            {
                con.Open();

                // Groups by hospital, area and product, and sorts by hospital name and then area,
                // so each hospital's rows arrive consecutively.
                string sqlCommand = "SELECT " +
                    "    e.hname AS hospital, " +
                    "    e.area AS area, " +
                    "    toothkind AS product, " +
                    "    SUM(d.price) AS productsPrice," +
                    " COUNT(toothkind) AS productsCount " +
                    "FROM mdetail d " +
                    "LEFT JOIN mechanic e ON e.id = d.mid " +
                    "LEFT JOIN mprocedure mp ON mp.mid = e.id AND isfinished = 0 " +
                        "LEFT JOIN hospital h ON h.name = e.hname " +
                    "WHERE 1 = 1 " + sqlCondition +
                    " GROUP BY e.hname, e.area, toothkind" +
                    " ORDER BY e.hname, e.area";

                cmd.CommandText = sqlCommand;
                cmd.Connection = con;

                rd = cmd.ExecuteReader();

                OrderStatDetail osDetail;

                string ohospital = "";
                string oarea = "";
                // The count and price arrays follow the index order of productsListArr. Slots for
                // products the hospital never ordered stay 0.
                int[] productsCountArr = new int[productsListArr.Count];
                double[] productsPriceArr = new double[productsListArr.Count];
                
                // 初始拥有的值赋给临时值
                if (rd.Read())
                {
                    // 赋为临时值
                    ohospital = rd["hospital"].ToString();
                    oarea = rd["area"].ToString();
                    for (int i = 0; i < productsListArr.Count; i++)
                        {
                            if (rd["product"].ToString() == productsListArr[i].ToString())
                            {
                                productsCountArr[i] = int.Parse(rd["productsCount"].ToString());
                                productsPriceArr[i] = double.Parse(rd["productsPrice"].ToString());
                        }
                    }
                }

                while (rd.Read())
                {
                    // 和临时值比较
                    if (rd["hospital"].ToString() == ohospital)
                    {
                        // 保存值
                        for (int i = 0; i < productsListArr.Count; i++)
                        {
                            if (rd["product"].ToString() == productsListArr[i].ToString())
                            {
                                productsCountArr[i] = int.Parse(rd["productsCount"].ToString());
                                productsPriceArr[i] = double.Parse(rd["productsPrice"].ToString());
                                }
                            }
                    }
                    else
                    {
                        // The hospital changed, so the pending hospital is emitted and the current
                        // row begins the next hospital with fresh arrays.
                        osDetail = new OrderStatDetail();

                                // 保存链表值
                                osDetail.setHospital(ohospital);
                                osDetail.setArea(oarea);
                                osDetail.setProductsCount(productsCountArr);
                                osDetail.setProductsPrice(productsPriceArr);
                                data.Add(osDetail);
                        
                                // 替换临时值
                                ohospital = rd["hospital"].ToString();
                                oarea = rd["area"].ToString();
                                productsCountArr = new int[productsListArr.Count];
                                productsPriceArr = new double[productsListArr.Count];
                                for (int i = 0; i < productsListArr.Count; i++)
                                    {
                                        if (rd["product"].ToString() == productsListArr[i].ToString())
                                        {
                                            productsCountArr[i] = int.Parse(rd["productsCount"].ToString());
                                            productsPriceArr[i] = double.Parse(rd["productsPrice"].ToString());
                                            }
                                        }

                                }
                            }

                // 加入最后一行
                osDetail = new OrderStatDetail();

                                // 保存链表值
                                osDetail.setHospital(ohospital);
                                osDetail.setArea(oarea);
                                osDetail.setProductsCount(productsCountArr);
                                osDetail.setProductsPrice(productsPriceArr);
                                // The last hospital is added only when the query produced rows,
                                // which keeps an empty result empty.
                                if (rd.HasRows) data.Add(osDetail);
                        

            }
            catch (Exception ex)
            {
                // If the handler returns, the hospitals emitted before the error are returned.
                CurrentException.throwsSelectException(ex);
            }
            finally
            {
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
            }
            return data;
        }

        /// <summary>
        /// 生成医生统计表数据
        /// </summary>
        /// <param name="productsListArr">产品名链表</param>
        /// <param name="sqlCondition">sql查询条件</param>
        /// <returns>保存订单统计表的链表</returns>
        public ArrayList getOrderStatByDoctor(ArrayList productsListArr, string sqlCondition)
        {
            // Receives one OrderStatDetail per consecutive run of rows sharing a doctor and
            // hospital.
            ArrayList data = new ArrayList();

            try
            {
                con.Open();

                // Groups by doctor, hospital, area and product, and sorts by area, hospital and
                // then doctor, so each doctor's rows within a hospital arrive together.
                string sqlCommand = "SELECT " +
                    "    e.dname AS doctor, " +
                    "    e.hname AS hospital, " +
                    "    e.area AS area, " +
                    "    toothkind AS product, " +
                    "    SUM(d.price) AS productsPrice," +
                    "    COUNT(toothkind) AS productsCount " +
                    "FROM mdetail d " +
                    "LEFT JOIN mechanic e ON e.id = d.mid " +
                    "LEFT JOIN mprocedure mp ON mp.mid = e.id AND isfinished = 0 " +
                    "LEFT JOIN hospital h ON h.name = e.hname " +
                    "WHERE 1 = 1 " + sqlCondition +
                    " GROUP BY e.dname, e.hname, e.area, toothkind" +
                    " ORDER BY e.area, e.hname, e.dname";

                cmd.CommandText = sqlCommand;
                cmd.Connection = con;

                rd = cmd.ExecuteReader();

                OrderStatDetail osDetail;

                string odoctor = "";
                string ohospital = "";
                string oarea = "";
                int[] productsCountArr = new int[productsListArr.Count];
                // The arrays are parallel to productsListArr. Unlisted products are skipped, and
                // missing ones stay 0.
                double[] productsPriceArr = new double[productsListArr.Count];
                
                // 初始拥有的值赋给临时值                                                 
                if (rd.Read())
                {
                    // 赋为临时值                                        
                    odoctor = rd["doctor"].ToString();
                    ohospital = rd["hospital"].ToString();
                    oarea = rd["area"].ToString();
                    for (int i = 0; i < productsListArr.Count; i++)
                        {
                            if (rd["product"].ToString() == productsListArr[i].ToString())
                            {
                                productsCountArr[i] = int.Parse(rd["productsCount"].ToString());
                                productsPriceArr[i] = double.Parse(rd["productsPrice"].ToString());
                        }
                    }
                }

                while (rd.Read())
                {
                    // 和临时值比较
                    if (rd["doctor"].ToString() == odoctor && rd["hospital"].ToString() == ohospital)
                    {
                        // 保存值
                        for (int i = 0; i < productsListArr.Count; i++)
                        {
                            if (rd["product"].ToString() == productsListArr[i].ToString())
                            {
                                productsCountArr[i] = int.Parse(rd["productsCount"].ToString());
                                productsPriceArr[i] = double.Parse(rd["productsPrice"].ToString());
                                }
                            }
                            }
                    else
                        {
                        // The doctor or hospital changed, so the pending entry is emitted and the
                        // current row starts the next one with new arrays.
                        osDetail = new OrderStatDetail();

                        // 保存链表值
                        osDetail.setDoctor(odoctor);
                        osDetail.setHospital(ohospital);
                        osDetail.setArea(oarea);
                        osDetail.setProductsCount(productsCountArr);
                        osDetail.setProductsPrice(productsPriceArr);
                        data.Add(osDetail);

                        // 替换临时值
                        odoctor = rd["doctor"].ToString();
                        ohospital = rd["hospital"].ToString();
                        oarea = rd["area"].ToString();
                        productsCountArr = new int[productsListArr.Count];
                        productsPriceArr = new double[productsListArr.Count];
                        for (int i = 0; i < productsListArr.Count; i++)
                            {
                                if (rd["product"].ToString() == productsListArr[i].ToString())
                                {
                                    productsCountArr[i] = int.Parse(rd["productsCount"].ToString());
                                    productsPriceArr[i] = double.Parse(rd["productsPrice"].ToString());
                                    }
                                }
                        }
                            }

                // 加入最后一行
                            osDetail = new OrderStatDetail();

                        // 保存链表值
                        osDetail.setDoctor(odoctor);
                        osDetail.setHospital(ohospital);
                        osDetail.setArea(oarea);
                        osDetail.setProductsCount(productsCountArr);
                        osDetail.setProductsPrice(productsPriceArr);
                        // The last doctor is still pending and is added only when rows were
                        // returned.
                        if (rd.HasRows) data.Add(osDetail);
            }
            catch (Exception ex)
            {
                // If the handler returns, the doctors emitted before the error are returned.
                CurrentException.throwsSelectException(ex);
            }
            finally
            {
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
            }
            return data;
        }

        /// <summary>
        /// 获取指定订单的指定产品的信息数
        /// </summary>
        /// <param name="mid">订单ID</param>
        /// <param name="tName">产品名称</param>
        /// <returns>订单所拥有的某个产品的信息数</returns>
        public string getPostCount(string mid, string tName)
        {
            // Stays "" if no row is read or the error handler returns.
            string postCount = "";

            try
            {
                // COUNT without GROUP BY always returns one row, so a number comes back, "0" when
                // the order has no rows for that product. The list builders parse it and multiply
                // it by the product price.
                string sql = "select COUNT(ToothKind) AS postCount" +
                        " from mdetail where MID = @mid and ToothKind = @tName";

                // Runs through SqlHelper with the static connection string set in the constructor,
                // not through con. This lets it be called while the list builders still have rd
                // open on con. The using block disposes the reader.
                using (SqlDataReader reader = SQLServer.SqlHelper.ExecuteReader(SQLServer.SqlHelper.CONN_STRING_NON_DTC_COMMUNITY, CommandType.Text, sql,
                    new SqlParameter("@mid", mid ?? ""),
                    new SqlParameter("@tName", tName ?? "")))
                {
                    if (reader.Read())
                    {
                        postCount = reader["postCount"].ToString();
                    }
                }

            }
            catch(Exception ex)
            {
                // Errors are passed to CurrentException; if that returns, "" is returned and the
                // caller's double.Parse would receive it.
                CurrentException.throwsSelectException(ex);
            }

            return postCount;
        }

        /// <summary>
        /// 获取订单中指定产品的折合
        /// </summary>
        /// <param name="mid">订单ID</param>
        /// <param name="tName">产品名称</param>
        /// <returns>订单中指定产品的折合</returns>
        public string getOrderSub(string mid, string tName)
        {
            // Stays "" when no group row comes back.
            string orderSub = "";
            try
            {
            // Returns one row per distinct price of the product within the order, holding the row
            // count times that price. Example: 3 rows at 80 give 240. With GROUP BY, no matching
            // rows means no result row at all.
            string sqlCondition = "select count(Tposition)* price as OrderSub from mdetail where mid=@mid and toothkind=@tName group by price  ";

             using (SqlDataReader reader1 = SQLServer.SqlHelper.ExecuteReader(SQLServer.SqlHelper.CONN_STRING_NON_DTC_COMMUNITY, CommandType.Text, sqlCondition,
                 new SqlParameter("@mid", mid ?? ""),
                 new SqlParameter("@tName", tName ?? "")))
             {
              // Only the first result row is read.
              if (reader1.Read())
              {
                orderSub = reader1["OrderSub"].ToString();
              }
             }
            }
            catch (Exception ex)
                {
                    // If CurrentException returns, the method returns whatever orderSub held, ""
                    // unless a row was already read.
                    CurrentException.throwsSelectException(ex);
                }
            return orderSub;
        }
    }
} 
