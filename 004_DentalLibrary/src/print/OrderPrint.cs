/*
 * Renders an order's finish and send states as small round badges. getOrderStateBmp makes a 60 by
 * 30 white bitmap and has drawOrderState paint on it. drawOrderState can also paint onto any
 * Graphics a caller supplies.
 */
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;

namespace DentalLibrary.print
{
    public class OrderPrint
    {
        public OrderPrint()
        {
        }

        public System.Drawing.Bitmap getOrderStateBmp(int finishState, int sendState)
        {
            Bitmap tmpBitmap = new Bitmap(60, 30, System.Drawing.Imaging.PixelFormat.Format32bppArgb);

            Graphics g = System.Drawing.Graphics.FromImage(tmpBitmap);
            g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.HighQuality;

            g.Clear(Color.White);

            drawOrderState(finishState, sendState, g);
            g.Dispose();
            // The Graphics is disposed here but the bitmap is returned undisposed, so the caller
            // owns it.
            return tmpBitmap;
        }

        public void drawOrderState(int finishState, int sendState, Graphics g)
        {

            int height = 10;//状态图标文字的大小

            Pen p = new Pen(Color.Black);
            Font font = new Font("宋体", height, FontStyle.Bold);
            StringFormat sf = new StringFormat();
            // Centre alignment on both axes places the character in the middle of its 20 by 20 box.
            sf.Alignment = StringAlignment.Center;
            sf.LineAlignment = System.Drawing.StringAlignment.Center;

            // Finish states 1 and 5 both show the first badge, spanning x 5 to 25. Send state 2
            // shows the second badge at x 35 to 55. Both fit the 60 by 30 bitmap at y 5 to 25, and
            // other values draw nothing.
            if (finishState == 1 || finishState == 5)
            {
                g.FillEllipse(Brushes.RoyalBlue, 5, 5, 20, 20);
                g.DrawString("交", font, Brushes.Black, new RectangleF(5, 5, 20, 20), sf);
            }

            if (sendState == 2)
            {
                g.FillEllipse(Brushes.OrangeRed, 35, 5, 20, 20);
                g.DrawString("发", font, Brushes.Black, new RectangleF(35, 5, 20, 20), sf);
            }
            p.Dispose();
            font.Dispose();
            sf.Dispose();

        }


    }
}
