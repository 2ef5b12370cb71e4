/*
 * Holds one order's procedure data together with a list of ProductProcedureDetail entries, and
 * uses that list to judge whether a record can be inserted. cannotInsertReasons scans the list and
 * collects message strings. canInsert returns true only when that collection comes back empty.
 * setProductProcedureDetailArr must be called before either check, because the scan reads the
 * list's Count directly.
 */
using System;
using System.Collections;
using System.Data.SqlClient;
using DentalLibrary;

/**
 * 订单工序详情
 */
namespace DentalLibrary.process
{
    public class OrderProcedureDetail
    {
        private int orderID;
        private int employeeID;
        private int procedureID;
        private string departmentName = "";
        private string accepterName = "";
        private int isFinished = 2;
        private ArrayList productProcedureDetailArr;
        /// <summary>
        /// Only stored and returned; the insert checks read the ArrayList, not this table.
        /// </summary>
        private Hashtable productProcedureDetailHash;

        public OrderProcedureDetail() 
        {
        }

        /**
           * 是否能成功的插入数据库
           * @return 是否能插入
           */
        public bool canInsert() 
        {
            // Rebuilds the whole list of reasons on every call, so the answer always reflects the
            // current product list.
            if (cannotInsertReasons().Count > 0) 
            {
              return false;
            }
            return true;
        }

        /**
           * 不能插入的原因
           */
        public ArrayList cannotInsertReasons() 
        {
            ArrayList arr = new ArrayList();
            ProductProcedureDetail productProcedureDetail;
            bool departmentProcedure = false;       //该订单是否有部门可以加工的工序
            bool employeeProcedure = false;         //该订单是否有员工可以加工的工序
            bool departmentProductcanInsert = true;  //部门是否可以加工
            bool employeeProductcanInsert = true;    //员工是否可以加工
            // An empty list still falls through to the checks below and yields four reasons. These
            // are the no-products message, both "cannot process" messages and the department "all
            // processed" message.
            if (productProcedureDetailArr.Count == 0) 
            {
                arr.Add("订单没有产品");
            }
            else 
            {
                for (int i = 0; i < productProcedureDetailArr.Count; i++) 
                {
                    productProcedureDetail = (ProductProcedureDetail)productProcedureDetailArr[i];
                    // A product with no department procedure name is skipped, and the scan goes on
                    // with the next product.
                    if (productProcedureDetail.getDepartmentProcedureName() == "") 
                    {
                        continue;
                    }
                    departmentProcedure = true;
                    // Compares only the lengths of the two strings. A mismatch in any single
                    // product clears this flag for the whole order.
                    if(productProcedureDetail.getDepartmentFinished().Length!=productProcedureDetail.getDepartmentProcedureName().Length)
                    {
                        departmentProductcanInsert = false;
                    }
                    // A product with no employee procedure name skips the employee checks, but it
                    // has already counted toward the department checks above.
                    if (productProcedureDetail.getEmployeeProcedureName() == "")
                    {
                        continue;
                    }
                    employeeProcedure = true;
                    if(productProcedureDetail.getEmployeeFinished().Length!=productProcedureDetail.getEmployeeProcedureName().Length)
                    {
                        employeeProductcanInsert = false;
                    }
                }
            }
            if (!departmentProcedure) 
            {
                arr.Add("该部门不能加工任何产品");
            }
            if (!employeeProcedure) 
            {
                arr.Add("该员工不能加工任何产品");
            }
            // The employee message is added only when the department one is not, so at most one of
            // the two "all processed" reasons appears.
            if (departmentProductcanInsert)
            {
                arr.Add("该部门已经加工了所有工序");
            }
            else if (employeeProductcanInsert)
            {
                arr.Add("该员工已经加工了所有工序");
            }
            return arr;
        }

        public int getOrderID() 
        {
            return this.orderID;
        }

        public void setOrderID(int orderID) 
        {
            this.orderID = orderID;
        }

        public void setEmployeeID(int employeeID) 
        {
            this.employeeID = employeeID;
        }

        public void setDepartmentName(String departmentName) 
        {
            this.departmentName = departmentName;
        }

        public String getAccepterName() 
        {
            return accepterName;
        }

        public void setAccepterName(String accepterName) 
        {
            this.accepterName = accepterName;
        }

        public int getProcedureID() 
        {
            return this.procedureID;
        }

        public void setProcedureID(int procedureID) 
        {
            this.procedureID = procedureID;
        }

        public int getIsFinished() 
        {
            return isFinished;
        }

        public void setIsFinished(int isFinished) 
        {
            this.isFinished = isFinished;
        }

        public ArrayList getProductProcedureDetailArr() 
        {
            return productProcedureDetailArr;
        }

        /// <summary>
        /// Keeps the caller's list reference, so later changes to that list show up in the next
        /// cannotInsertReasons call.
        /// </summary>
        public void setProductProcedureDetailArr(ArrayList productProcedureDetailArr) 
        {
            this.productProcedureDetailArr = productProcedureDetailArr;
        }

        public Hashtable getProductProcedureDetailHash()
        { 
            return productProcedureDetailHash;
        }

        public void setProductProcedureDetailHash(Hashtable productProcedureDetailHash)
        {
            this.productProcedureDetailHash = productProcedureDetailHash;
        }
    }
}
