/*
 * Holds print-template settings: a template string and id, numeric layout values, the TimeLX and
 * PriceLX strings, font settings, UPrice and a Graphics surface. Every backing field is static, so
 * all instances share one set of values. A setter called through any instance changes what every
 * other instance reads, and values last for the whole process until they are overwritten. Callers
 * must set the properties before the code that reads them runs, because nothing here resets them
 * between uses.
 */
using System.Drawing.Printing;
using System.Drawing;

namespace SydeDex
{
    public class GetMBModel
    {
        private static string printFormwork;
        public string PrintFormwork
        {
            set
            {
                printFormwork = value;
            }
            get
            {
                return printFormwork;
            }
        }
        /// <summary>
        /// The numeric settings start at 0 until a setter runs, and the string fields start as
        /// null.
        /// </summary>
        private static int mbid = 0;
        public int Mbid
        {
            set
            {
                mbid = value;
            }
            get
            {
                return mbid;
            }
        }
        private static int cross = 0;
        public int Cross
        {
            set
            {
                cross = value;
            }
            get
            {
                return cross;
            }
        }
        private static float rowPicth = 0;
        public float RowPicth
        {
            set
            {
                rowPicth = value;
            }
            get
            {
                return rowPicth;
            }
        }
        private static string timeLX;
        public string TimeLX
        {
            set
            {
                timeLX = value;
            }
            get
            {
                return timeLX;
            }
        }
        private static string priceLX;
        public string PriceLX
        {
            set
            {
                priceLX = value;
            }
            get
            {
                return priceLX;
            }
        }
        /// <summary>
        /// Only a reference to the Graphics object is kept. This class never disposes it, so its
        /// lifetime is up to its creator, and the reference stays here even after the object is
        /// disposed elsewhere.
        /// </summary>
        private static Graphics g;
        public Graphics gpi
        {
            set
            {
                g = value;
            }
            get
            {
                return g;
            }
        }
        private static string fontName;
        public string FontName
        {
            set
            {
                fontName = value;
            }
            get
            {
                return fontName;
            }
        }
        private static float fontSize = 0;
        public float FontSize
        {
            set
            {
                fontSize = value;
            }
            get
            {
                return fontSize;
            }
        }
        /// <summary>
        /// Underline and Bold are plain strings, not booleans. Whatever text the caller sets is
        /// returned unchanged, and no value is interpreted here.
        /// </summary>
        private static string underline;
        public string Underline
        {
            set
            {
                underline = value;
            }
            get
            {
                return underline;
            }
        }
        private static string bold;
        public string Bold
        {
            set
            {
                bold = value;
            }
            get
            {
                return bold;
            }
        }
        private static string uPrice;
        public string UPrice
        {
            set
            {
                uPrice = value;
            }
            get
            {
                return uPrice;
            }
        }
    }
}
