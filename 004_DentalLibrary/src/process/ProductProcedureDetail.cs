/*
 * Holds one product's id, name and count, plus four text values. The getters for those four text
 * values do not return the stored text directly. Instead they pass it through
 * CustomArray.filterMultiple with the '/' character, while the setters store exactly what they
 * receive, so a value read back can differ from the one written. The text fields start as empty
 * strings and the two ints start at 0.
 */
namespace DentalLibrary.process
{
    public class ProductProcedureDetail
    {
        private int productID;
        private string productName = "";
        private int productsCount;

        private string departmentProcedureName = "";
        private string employeeProcedureName = "";

        private string departmentFinished = "";
        private string employeeFinished = "";

        public ProductProcedureDetail()
        {

        }

        public int getProductID()
        {
            return productID;
        }
        public void setProductID(int productID)
        {
            this.productID =productID;
        }

        /// <summary>
        /// productName is returned unchanged, unlike the four text fields below, which go through
        /// filterMultiple.
        /// </summary>
        public string getProductName()
        {
            return productName;
        }
        public void setProductName(string productName)
        {
            this.productName = productName;
        }

        public int getProductsCount()
        {
            return productsCount;
        }
        public void setProductsCount(int productsCount)
        {
            this.productsCount = productsCount;
        }

        /// <summary>
        /// Each call runs filterMultiple again on the raw stored text. Nothing is cached, so
        /// repeated reads redo the work and the raw value stays intact for later calls.
        /// </summary>
        public string getDepartmentProcedureName()
        {
            return DentalLibrary.current.CustomArray.filterMultiple(departmentProcedureName, '/');
        }
        public void setDepartmentProcedureName(string departmentProcedureName)
        {
            this.departmentProcedureName = departmentProcedureName;
        }

        public string getEmployeeProcedureName()
        {
            return DentalLibrary.current.CustomArray.filterMultiple(employeeProcedureName, '/');
        }
        public void setEmployeeProcedureName(string employeeProcedureName)
        {
            this.employeeProcedureName = employeeProcedureName;
        }

        public string getDepartmentFinished()
        {
            return DentalLibrary.current.CustomArray.filterMultiple(departmentFinished, '/');
        }
        public void setDepartmentFinished(string departmentFinished)
        {
            this.departmentFinished = departmentFinished;
        }

        public string getEmployeeFinished()
        {
            return DentalLibrary.current.CustomArray.filterMultiple(employeeFinished, '/');
        }
        public void setEmployeeFinished(string employeeFinished)
        {
            this.employeeFinished = employeeFinished;
        }
    }
}
