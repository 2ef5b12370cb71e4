/*
 * Reads the screen's horizontal and vertical DPI from a desktop Graphics object and returns both
 * as one string.
 */
using System;
using System.Drawing;

namespace ClassDPI
{
    public class CDPI
    {
        /// <summary>
        /// 屏幕分辨率 "x_y"，如 "96_96"。
        /// </summary>
        public static string DPI()
        {
            using (Graphics g = Graphics.FromHwnd(IntPtr.Zero))
            {
                // Each float DPI is rounded to a whole number by Convert.ToInt32 before the two
                // are joined.
                return Convert.ToInt32(g.DpiX) + "_" + Convert.ToInt32(g.DpiY);
            }
        }
    }
}
