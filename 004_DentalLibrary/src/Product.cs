/*
 * Holds the fields of one product line as strings and string arrays, behind properties that read
 * and write them directly. Only SmallCount adds behaviour: its getter pads a value with no decimal
 * point to two decimals and stores the padded value back. Unit starts as "" while the other fields
 * start as null.
 */
using System;


namespace DentalLibrary
{
    public class Product
    {
        #region ProductInfo
        private String productName;
        private String pcolor;
        private String proSPrice;
        private String proBPrice;
        private String proNum;
        private String mRemark;
        private String material;
        /// <summary>
        /// Starts as "", so Unit returns null only if a caller sets it to null.
        /// </summary>
        private String unit="";
        private String smallCount;
        private String[] tposition;
        private String[] lost;
        public String ProductName
        {
            get
            {
                return productName;
            }
            set
            {
                productName = value;
            }
        }
        public String Pcolor
        {
            get
            {
                return pcolor;
            }
            set
            {
                pcolor = value;
            }
        }
    
        public String ProSPrice
        {
            get
            {
                return proSPrice;
            }
            set
            {
                proSPrice = value;
            }
        }
        public String ProBPrice
        {
            get
            {
                return proBPrice;
            }
            set
            {
                proBPrice = value;
            }
        }
        public String ProNum
        {
            get
            {
                return proNum;
            }
            set
            {
                proNum = value;
            }
        }
        public String MRemark
        {
            get
            {
                return mRemark;
            }
            set
            {
                mRemark = value;
            }
        }
        public String Material
        {
            get
            {
                return material;
            }
            set
            {
                material = value;
            }
        }
        /// <summary>
        /// The getter changes the stored value. "12" becomes "12.00" on the first read and then
        /// stays so, because the next read finds the dot. A value such as "12.5" is returned as is.
        /// An unset value throws on Split, so SmallCount must be set before it is read.
        /// </summary>
        public String SmallCount
        {
            get
            {
                string[] str=smallCount.Split('.');
                if(str.Length<2)
                    smallCount += ".00";
               return smallCount;
            }
            set
            {
                smallCount = value;
            }
        }
        /// <summary>
        /// Getter and setter hand over the same array object, so changes a caller makes to its
        /// elements show up in this product.
        /// </summary>
        public String[] TPosition
        {
            get
            {
                return tposition;
            }
            set
            {
                tposition = value;
            }
        }
        public String[] Lost
        {
            get
            {
                return lost;
            }
            set
            {
                lost = value;
            }
        }
        public String Unit
        {
            get
            {
                return unit;
            }
            set
            {
                unit = value;
            }
        }
        #endregion
    }
}
