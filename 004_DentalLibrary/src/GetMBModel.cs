/*
 * Holds the values taken from a receipt template for printing: template text and id, cut-line
 * count and spacing, font settings, a Graphics object and several text values. Every backing field
 * is static while the properties are instance members, so all instances share one set of values. A
 * value set through one instance is read back through every other, and the last assignment wins.
 */
using System;

namespace DentalLibrary
{
    //在小票模板上提取数值的实体类
    public class GetMBModel
    {
        private static String printFormwork;
        public String PrintFormwork
        {
            get { return printFormwork; }
            set { printFormwork = value; }
        } 

        private static Int32 mbid;
        public Int32 Mbid
        {
            get { return mbid; }
            set { mbid = value; }
        }

        private static Int32 cross; //切割线条数
        public Int32 Cross
        {
            get { return cross; }
            set { cross = value; }
        }
        
        private static Single rowPicth; //切割线之间的距离
        public Single RowPicth
        {
            get { return rowPicth; }
            set { rowPicth = value; }
        }
        
        private static String timeLX;
        public String TimeLX
        {
            get { return timeLX; }
            set { timeLX = value; }
        }
        
        private static String priceLX;
        public String PriceLX
        {
            get { return priceLX; }
            set { priceLX = value; }
        }

        /// <summary>
        /// Only a reference is kept here; this class neither creates nor disposes the Graphics, so
        /// its lifetime belongs to whoever assigns it, and a disposed one stays stored.
        /// </summary>
        private static System.Drawing.Graphics g;//图形设备
        public System.Drawing.Graphics gpi
        {
            get { return g; }
            set { g = value; }
        }

        private static String fontName; //字体名称
        public String FontName
        {
            get { return fontName; }
            set { fontName = value; }
        }

        private static Single fontSize; //字体大小
        public Single FontSize
        {
            get { return fontSize; }
            set { fontSize = value; }
        }

        /// <summary>
        /// Underline and Bold hold text, not booleans, so how a value maps to on or off is left to
        /// the code that reads them.
        /// </summary>
        private static String underline; //字体是否有下划线
        public String Underline
        {
            get { return underline; }
            set { underline = value; }
        }

        private static String bold; //字体是否加粗
        public String Bold
        {
            get { return bold; }
            set { bold = value; }
        }

        private static String uPrice;
        public String UPrice
        {
            get { return uPrice; }
            set { uPrice = value; }
        }
    }
}
