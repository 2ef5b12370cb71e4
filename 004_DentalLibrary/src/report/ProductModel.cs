/*
 * Serves as a plain data holder of float, int, double, bool and string settings plus three lists
 * of strings. Each value is exposed through a property that reads or writes its field unchanged.
 * No property checks or converts its value, and none affects another.
 */
using System.Collections.Generic;

namespace DentalLibrary.report
{
    public   class ProductModel
    {
        public ProductModel()
        {
        }

        /// <summary>
        /// Numeric fields start at zero, bold at false and fontSt at null until they are set.
        /// </summary>
        private float rowHeight;

        public float RowHeight
        {
            get { return rowHeight; }
            set { rowHeight = value; }
        }
        private int columnsNUM;

        public int ColumnsNUM
        {
            get { return columnsNUM; }
            set { columnsNUM = value; }
        }
        private float ztsize;
        public float ZTsize
        {
            get { return ztsize; }
            set { ztsize = value; }
        }
        private string fontSt;

        public string Fontstname
        {
            get { return fontSt; }
            set { fontSt = value; }
        }
        private bool bold;
        public bool Bold
        {
            get { return bold; }
            set { bold = value; }
        }
        private float left;
        public float Left
        {
            get { return left; }
            set { left = value; }
        }
        private float top;
        public float Top
        {
            get { return top; }
            set { top = value; }
        }
        private float firstColumns;
        public float FristColumns
        {
            get { return firstColumns; }
            set { firstColumns = value; }
        }
        /// <summary>
        /// The three lists start empty rather than null, so callers can add to them straight away.
        /// Each setter replaces the list object itself.
        /// </summary>
        List<string> proname = new List<string>();

        public List<string> Proname
        {
            get { return proname; }
            set { proname = value; }
        }
        List<string> pronum = new List<string>();

        public List<string> ProNum
        {
            get { return pronum; }
            set { pronum = value; }
        }
        List<string> proPrice = new List<string>();

        public List<string> ProPrice
        {
            get { return proPrice; }
            set { proPrice = value; }
        }
        /// <summary>
        /// Ttop is a double while Top is a float. They are separate fields, so setting one leaves
        /// the other unchanged.
        /// </summary>
        private double ttop ;

        public double Ttop
        {
            get { return ttop; }
            set { ttop = value; }
        }


    }
}
