/*
 * Renders a dental tooth-position chart: a cross splits the area into four quadrants, and tooth
 * codes from '/'-separated strings are written into them. Each code is a quadrant digit 1 to 4
 * followed by a tooth number 1 to 8, such as "11" or "23". Each getToothPositionBmp overload
 * creates a 180×30 white bitmap and passes its Graphics, at origin 0,0 and zoom 1, to the
 * drawToothPosition overload that takes the same extra strings. It then disposes the Graphics and
 * returns the bitmap. The drawToothPosition overloads can also be called on any Graphics at any
 * offset and integer zoom, which scales the chart, font and cells. Tokens starting with 5 or 6 add
 * a 上颌 or 下颌 label to the right of the cross instead of a tooth.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
namespace DentalLibrary.print
{
    /// <summary>
    /// Keeps no fields; each call builds its own pen, font and string formats and disposes them on
    /// a normal return, so one instance can draw any number of charts.
    /// </summary>
    public class ToothPosition
    {
        /// <summary>
        /// No setup is needed because no state is kept between calls.
        /// </summary>
        public ToothPosition()
        {

        }

        /// <summary>
        /// 获取牙位图
        /// </summary>
        public Bitmap getToothPositionBmp(string teethPositionStr)
        {
            // The plain chart is 120 wide at zoom 1, which leaves 60 pixels right of the cross for
            // a jaw label drawn at x=120 with a 32-pixel box.
            Bitmap img = new Bitmap(180,   30,   PixelFormat.Format32bppArgb);
            // The Graphics is disposed before returning but the bitmap is not; it passes to the
            // caller, who must dispose it.
            Graphics g = Graphics.FromImage(img);
            g.SmoothingMode = SmoothingMode.HighQuality;
            g.Clear(Color.White);
            
            drawToothPosition(teethPositionStr,0,0,1,g);
           
            g.Dispose();
            return img;
        }

        /// <summary>
        /// 获取牙位图
        /// </summary>
        public Bitmap getToothPositionBmp(string teethPositionStr, string lostTeethPositionStr)
        {
            // Same canvas and steps as the plain variant, but the chart drawn into it is 150
            // pixels wide at zoom 1.
            Bitmap img = new Bitmap(180, 30, PixelFormat.Format32bppArgb);
            Graphics g = Graphics.FromImage(img);
            g.SmoothingMode = SmoothingMode.HighQuality;
            g.Clear(Color.White);

            // lostTeethPositionStr must be non-null, since the called overload calls Trim on it
            // straight away.
            drawToothPosition(teethPositionStr, lostTeethPositionStr, 0, 0, 1, g);

            g.Dispose();
            return img;
        }

        /// <summary>
        /// 查找桥的生成图
        /// </summary>
        public Bitmap getToothPositionBmp(string teethPositionStr, string lostTeethPositionStr, string Bridege)
        {
            // Canvas and disposal follow the other two variants; only the drawing call differs.
            Bitmap img = new Bitmap(180, 30, PixelFormat.Format32bppArgb);
            Graphics g = Graphics.FromImage(img);
            g.SmoothingMode = SmoothingMode.HighQuality;
            g.Clear(Color.White);

            // The bridge string is passed unchanged; the called overload strips its '/' and ','
            // separators itself.
            drawToothPosition(teethPositionStr, lostTeethPositionStr, Bridege, 0, 0, 1, g);

            g.Dispose();
            return img;
        }

        /// <summary>
        /// Draws the plain chart at (X,Y): a cross 120·zoom by 30·zoom with one centred string of
        /// tooth digits in each quarter. Every token must be non-empty. A token starting with 1 to
        /// 4 needs a second character that is a digit 1 to 8, or Substring, int.Parse or the array
        /// index throws.
        /// </summary>
        public void drawToothPosition(string teethPositionStr, int X, int Y, int zoom,Graphics g)
        {
            // W and H scale with zoom; at zoom 1 the cross spans 120×30, at zoom 2 it spans
            // 240×60.
            int W = 120 * zoom;
            int H = 30 * zoom;
            int a = 0;
            // Font size also sets the label box width, fontsize*4, which is 32 at zoom 1.
            int fontsize =8*zoom;
            
            // Eight slots per quadrant, with '-' meaning absent. Quadrants 1 and 4 are filled in
            // reverse, so tooth 1 ends up last and sits nearest the vertical line once joined.
            // Quadrants 2 and 3 are filled in order, so tooth 1 comes first.
            string[] t1 = new string[8] {"-","-","-","-","-","-","-","-"};//上颌右一-8
            string[] t2 = new string[8] {"-","-","-","-","-","-","-","-"};//上颌左1-8
            string[] t3 = new string[8] {"-","-","-","-","-","-","-","-"};//下颌左1-8
            string[] t4 = new string[8] {"-","-","-","-","-","-","-","-"};//下颌右1-8
            string shangh="";
            string xiah ="";
           

            Pen bp = new Pen(Color.Black);
            Font drawFont = new Font("宋体", fontsize, FontStyle.Regular);
            StringFormat drawFormat = new StringFormat();
            StringFormat drawFormat2 = new StringFormat();
            
            drawFormat.Alignment = StringAlignment.Center;
            drawFormat.LineAlignment = StringAlignment.Center;
           
            drawFormat2.Alignment = StringAlignment.Center;
            drawFormat2.LineAlignment = StringAlignment.Center;

            // a insets both cross lines from the chart edges by H/10, which is 3 pixels at zoom 1.
            a = H / 10;
            
            // An empty string gives no tokens. A trailing or doubled '/' gives an empty token,
            // which throws at Substring(0, 1).
            string[] teethPs = teethPositionStr == "" ? new string[0] : teethPositionStr.Split('/');

            foreach (string t in teethPs)
            {
                // The first character picks the quadrant or label; tokens starting with anything
                // other than 1 to 6 are skipped.
                switch (t.Substring(0, 1))
                {
                    case "1":
                        // For quadrant 1 the slot is 8 minus the tooth number, so "13" goes to
                        // index 5 and "18" to index 0. Only the digit is stored, so a repeated
                        // code overwrites its slot and is drawn once.
                        t1[t1.Length - int.Parse(t.Substring(1, 1))] = t.Substring(1, 1);
                        break;

                    case "2":
                        // Quadrant 2 uses tooth number minus 1, so "21" fills index 0 and "28"
                        // fills index 7.
                        t2[int.Parse(t.Substring(1, 1)) - 1] = t.Substring(1, 1);
                        break;

                    case "3":
                        t3[int.Parse(t.Substring(1, 1)) - 1] = t.Substring(1, 1);
                        break;

                    case "4":
                        t4[t4.Length - int.Parse(t.Substring(1, 1))] = t.Substring(1, 1);
                        break;

                    case "5":
                        // Codes 5 and 6 only turn on the jaw labels; anything after their first
                        // character is ignored.
                        shangh = "上颌";
                        break;

                    case "6":
                        xiah = "下颌";
                        break;
                }
            }

            //画线
            g.DrawLine(bp, X + a, Y + H / 2, X + W - a,Y + H / 2);
            // The vertical line at W/2 separates quadrants 1 and 4 on the left from 2 and 3 on the
            // right; the horizontal line separates upper from lower.
            g.DrawLine(bp, X + W / 2, Y+a, X + W / 2, Y + H - a);

           
            //画文字
            g.DrawString(String.Join("", t1).Replace("-", ""), drawFont, Brushes.Black, new RectangleF(X, Y, W / 2, H/2),drawFormat);//左上
            // The '-' placeholders are removed before drawing, so "14/12/23" gives "42" in the
            // upper-left quarter and "3" in the upper-right quarter, each centred in a W/2 by H/2
            // box.
            g.DrawString(String.Join("", t2).Replace("-", ""), drawFont, Brushes.Black, new RectangleF(X + W / 2, Y, W / 2, H/2), drawFormat2);//右上
            g.DrawString(String.Join("", t3).Replace("-", ""), drawFont, Brushes.Black, new RectangleF(X + W / 2, Y + H / 2, W / 2, H/2), drawFormat2);//右下
            g.DrawString(String.Join("", t4).Replace("-", ""), drawFont, Brushes.Black, new RectangleF(X, Y + H / 2, W / 2, H / 2), drawFormat);//左下
            if (shangh != "")
            {
                // The label box starts at X+W, just outside the cross, level with the upper
                // quadrants; the lower label uses the lower half.
                g.DrawString(shangh, drawFont, Brushes.Black, new RectangleF(X + W, Y, fontsize*4, H / 2), drawFormat2);
            }
            if (xiah != "")
            {
                g.DrawString(xiah, drawFont, Brushes.Black, new RectangleF(X + W, Y + H / 2, fontsize*4, H / 2), drawFormat2);
            }
            // Only objects made here are disposed; the Graphics belongs to the caller.
            bp.Dispose(); drawFont.Dispose(); drawFormat.Dispose(); drawFormat2.Dispose();


        }


        /// <summary>
        /// Draws the lost-teeth chart: a 150·zoom by 30·zoom cross where each tooth has its own
        /// cell. Tooth 1 sits next to the vertical line and tooth 8 is outermost. Teeth also listed
        /// as lost are drawn in red with a red line across their cell. Empty slots still use their
        /// cell, so every tooth keeps a fixed position. Both strings must be non-null.
        /// </summary>
        public void drawToothPosition(string teethPositionStr, string lostTeethPositionStr,int X, int Y, int zoom, Graphics g)
        {

            int W = 150 * zoom;
            int H = 30 * zoom;
            int a = 0;
            // pfontsize is the width of one tooth cell and the step between neighbouring teeth;
            // fontsize is the glyph size.
            int fontsize = 10 * zoom;
            int pfontsize = 8 * zoom;
            
            // Slots start as one space, so Trim() tells filled slots from empty ones, and an empty
            // slot draws as an invisible space.
            string[] t1 = new string[8] { " ", " ", " ", " ", " ", " ", " ", " " };//上颌右一-8
            string[] t2 = new string[8] { " ", " ", " ", " ", " ", " ", " ", " " };//上颌左1-8
            string[] t3 = new string[8] { " ", " ", " ", " ", " ", " ", " ", " " };//下颌左1-8
            string[] t4 = new string[8] { " ", " ", " ", " ", " ", " ", " ", " " };//下颌右1-8
            string shangh = "";
            string xiah = "";
            
           
            // Strings of only whitespace count as empty here.
            string[] teethPs = teethPositionStr.Trim() == "" ? new string[0] : teethPositionStr.Split('/');
            string[] lostTeethPs = lostTeethPositionStr.Trim() == "" ? new string[0] : lostTeethPositionStr.Split('/');
            bool flag = true;
            // Appends a marker to each token: '1' if the exact code is in the lost list, otherwise
            // '0'. So "11" becomes "111" or "110", and character 2 later selects red.
            for (int j = 0; j <= teethPs.Length - 1; j++)
            {
                bool flag1 = false;
                for (int k = 0; k <= lostTeethPs.Length - 1; k++)
                {
                    if (lostTeethPs[k] == teethPs[j])
                    {
                        flag1 = true;
                    }
                }

                if (flag1)
                {
                    teethPs[j] = teethPs[j] + "1";
                }
                else
                {
                    teethPs[j] = teethPs[j] + "0";
                }

                // flag stays true only while no token has a quadrant digit below 5, meaning no
                // real teeth; int.Parse throws if a first character is not a digit.
                if (int.Parse(teethPs[j].Substring(0, 1)) < 5)
                {
                    flag = false;
                }
            }

            // When real teeth are present, a lost tooth that is not also in the teeth list never
            // reaches the drawing steps.
            teethPositionStr = string.Join("/",teethPs);
            // When the tooth list holds no real teeth, the lost teeth are drawn on their own.
            // "11/21" becomes "111/211/" and is placed in front of the rest. The '/' left at the
            // end by an empty tooth list is cut off.
            if (flag && lostTeethPositionStr != "")
            {
                string teethP = lostTeethPositionStr + "/";
                teethP = teethP.Replace("/", "1/");
                // For example, teeth "5" with lost "11" gives "111/50": a red tooth 1 plus the
                // upper-jaw label, since the marked label "50" still starts with 5.
                teethPositionStr = (teethP + teethPositionStr).TrimEnd('/');
            }
            
            Pen bp = new Pen(Color.Black);
            Font drawFont = new Font("宋体", fontsize, FontStyle.Regular);
            StringFormat drawFormat = new StringFormat();
            StringFormat pdrawFormat = new StringFormat();
            StringFormat drawFormat2 = new StringFormat();

            // Near alignment is used only for the jaw labels; the tooth digits use the centred
            // drawFormat2.
            drawFormat.Alignment = StringAlignment.Near;
            drawFormat.LineAlignment = StringAlignment.Center;

            pdrawFormat.Alignment = StringAlignment.Far;
            pdrawFormat.LineAlignment = StringAlignment.Far;

            drawFormat2.Alignment = StringAlignment.Center;
            drawFormat2.LineAlignment = StringAlignment.Center;

            // a is the inset of the cross lines, H/10, which is 3 pixels at zoom 1.
            a = H / 10;

            // Re-split after marking, so every tooth token now has at least three characters.
            string[] teethPs2 = teethPositionStr.Trim() == "" ? new string[0] : teethPositionStr.Split('/');

            foreach (string t in teethPs2)
            {
                switch (t.Substring(0, 1))
                {
                    case "1":
                        // Unlike the plain chart, slots keep the whole marked token so the marker
                        // can be read while drawing; a repeated code still overwrites its slot.
                        t1[t1.Length - int.Parse(t.Substring(1, 1))] = t;
                        break;

                    case "2":
                        t2[int.Parse(t.Substring(1, 1)) - 1] = t;
                        break;

                    case "3":
                        t3[int.Parse(t.Substring(1, 1)) - 1] = t;
                        break;

                    case "4":
                        t4[t4.Length - int.Parse(t.Substring(1, 1))] = t;
                        break;

                    case "5":
                        shangh = "上颌";
                        break;

                    case "6":
                        xiah = "下颌";
                        break;
                }
            }

            //画线
            g.DrawLine(bp, X + a, Y + H / 2, X + W - a, Y + H / 2);
            // The vertical line at W/2 is the midline from which every cell offset below is
            // measured.
            g.DrawLine(bp, X + W / 2, Y+a, X + W / 2, Y + H - a);

            //画文字
            int spaceX=2;
            // Each offset is the gap between the vertical line and the near edge of the current
            // cell, starting at 2. spaceX serves the upper left, spaceX2 both right quadrants and
            // spaceX3 the lower left; all grow together.
            int spaceX2 = 2;
            int spaceX3 = 2;

            // toothColor is reset to black after each quadrant so red never carries over to the
            // next tooth.
            Brush toothColor = Brushes.Black;

            // Column i runs outward: i=0 is tooth 1 in every quadrant. Math.Abs(i - 7) equals 7 -
            // i here and reads quadrants 1 and 4 from their reversed slots.
            for (int i = 0; i <= 7; i++)
            {
                // An upper-left cell spans W/2 - spaceX - pfontsize to W/2 - spaceX; at zoom 1
                // with i=0 that is x=65 to 73, with the midline at 75.
                if (t1[Math.Abs(i - 7)].Trim() != "")
                {
                    // Character 2 is the lost marker; the red line runs across the cell at H/4 -
                    // 2, which is y=5 at zoom 1.
                    if (t1[Math.Abs(i - 7)].Substring(2,1)=="1")
                    {
                        toothColor = Brushes.Red;
                        g.DrawLine(Pens.Red, X + W / 2 - spaceX - pfontsize, Y + H/4-2, X + W / 2 - spaceX, Y + H/4-2); 
                    }
                    // The token is cut to its tooth digit before drawing.
                    t1[Math.Abs(i - 7)] = t1[Math.Abs(i - 7)].Substring(1, 1);
                    
                }
                // An empty slot draws a space but still uses its column, so positions in all
                // quadrants stay aligned.
                g.DrawString(t1[Math.Abs(i - 7)], drawFont, toothColor, new RectangleF(X + W / 2 - spaceX - pfontsize, Y, pfontsize, H/2), drawFormat2);//左上//1，7
                
                toothColor = Brushes.Black;
                if (t2[i].Trim() != "")
                {
                    if (t2[i].Substring(2, 1) == "1")
                    {
                        toothColor = Brushes.Red;
                        // Right-side cells start at W/2 + spaceX2 and extend outward by one cell
                        // width.
                        g.DrawLine(Pens.Red, X + W / 2 + spaceX2, Y + H / 4 - 2, X + W / 2 + spaceX2 + pfontsize, Y + H / 4 - 2); 
                    }
                    t2[i] = t2[i].Substring(1, 1);
                }
                g.DrawString(t2[i], drawFont, toothColor, new RectangleF(X + W / 2 + spaceX2, Y, pfontsize, H / 2), drawFormat2);//右上
                
                toothColor = Brushes.Black;

                if (t3[i].Trim() != "")
                {
                    if (t3[i].Substring(2, 1) == "1")
                    {
                        toothColor = Brushes.Red;
                        // Lower teeth get their red line at 3H/4 - 2, which is y=20 at zoom 1
                        // because 90/4 truncates to 22.
                        g.DrawLine(Pens.Red, X + W / 2 + spaceX2, Y + 3*H / 4 - 2, X + W / 2 + spaceX2 + pfontsize, Y + 3 * H / 4 - 2); 
                    }
                    t3[i] = t3[i].Substring(1, 1);
                }
                g.DrawString(t3[i], drawFont, toothColor, new RectangleF(X + W / 2 + spaceX2, Y + H / 2, pfontsize, H / 2), drawFormat2);//右下

                toothColor = Brushes.Black;
                if (t4[Math.Abs(i - 7)].Trim() != "")
                {
                    if (t4[Math.Abs(i - 7)].Substring(2, 1) == "1")
                    {
                        toothColor = Brushes.Red;
                        g.DrawLine(Pens.Red, X + W / 2 - spaceX3 - pfontsize, Y + 3 * H / 4 - 2, X + W / 2 - spaceX3, Y + 3 * H / 4 - 2);   
                    }
                    t4[Math.Abs(i - 7)] = t4[Math.Abs(i - 7)].Substring(1, 1);
                }
                g.DrawString(t4[Math.Abs(i - 7)], drawFont, toothColor, new RectangleF(X + W / 2 - spaceX3 - pfontsize, Y + H / 2, pfontsize, H / 2), drawFormat2);//左下

                toothColor = Brushes.Black;
                // Each column steps one cell; at zoom 1 the eighth cell ends 66 pixels from the
                // midline, inside the 75-pixel half width.
                spaceX +=pfontsize;
                spaceX2 += pfontsize;
                spaceX3 += pfontsize;
            }

            if (shangh != "")
            {
                // The jaw labels use near alignment in a box starting at X+W, so they start flush
                // against the right end of the cross.
                g.DrawString(shangh, drawFont, Brushes.Black, new RectangleF(X + W, Y, fontsize*4, H / 2), drawFormat);
            }

            if (xiah != "")
            {
                g.DrawString(xiah, drawFont, Brushes.Black, new RectangleF(X + W, Y + H / 2, fontsize*4, H / 2), drawFormat);
            }
            // Only what this method created is disposed; the Graphics and the static Brushes and
            // Pens are not.
            bp.Dispose(); drawFont.Dispose(); drawFormat.Dispose(); pdrawFormat.Dispose(); drawFormat2.Dispose();

            
        }

         /// <summary>
         /// Draws the bridge chart. Lost teeth are merged into the tooth list, and empty slots take
         /// no room, so each quadrant's teeth pack toward the vertical line. A repeated tooth is
         /// drawn as two digits. A black line marks every tooth whose code lies inside a bridge
         /// range. bridege holds four-digit start–end pairs and must be non-null, as must both
         /// tooth strings.
         /// </summary>
         public void drawToothPosition(string teethPositionStr, string lostTeethPositionStr, string bridege,int X, int Y, int zoom, Graphics g)
        {

            int W = 150 * zoom;
            int H = 30 * zoom;
            // Interval is the inset of the cross lines, H/10.
            int Interval = 0;
            int fontsize = 10 * zoom;
            int pfontsize = 8 * zoom;
            
            string[] t1 = new string[8] { " ", " ", " ", " ", " ", " ", " ", " " };//上颌右一-8
            string[] t2 = new string[8] { " ", " ", " ", " ", " ", " ", " ", " " };//上颌左1-8
            string[] t3 = new string[8] { " ", " ", " ", " ", " ", " ", " ", " " };//下颌左1-8
            string[] t4 = new string[8] { " ", " ", " ", " ", " ", " ", " ", " " };//下颌右1-8
            string shangh = "";
            string xiah = "";
            // Up to eight bridge ranges, each four characters: start code then end code; ' ' marks
            // an unused slot.
            string[] bridgePostions = new string[8] { " ", " ", " ", " ", " ", " ", " ", " " };

            string[] teethPs = teethPositionStr.Trim() == "" ? new string[0] : teethPositionStr.Split('/');
            string[] lostTeethPs = lostTeethPositionStr.Trim() == "" ? new string[0] : lostTeethPositionStr.Split('/');

            bool flag = true;
            bool flag2 = false;

            // "1114/2123" becomes "11142123" and splits into "1114" and "2123". Characters after
            // the last full group of four are ignored, and at most eight groups fit the array.
            bridege = bridege.Replace("/", "");
            bridege = bridege.Replace(",", "");
            for(int i=0;i<=bridege.Length/4-1;i++)
            {
                bridgePostions[i] = bridege.Substring(4 * i, 4);
            }

            // Every tooth token goes in, repeats included; then each lost code not already present
            // by exact match is added.
            List<string> lisLPositions = new List<string>();

            // Every element of teethPs is copied into the merged list.
            for (int i = 0; i <= teethPs.Length - 1; i++)
                lisLPositions.Add(teethPs[i]);

            for (int i = 0; i <= lostTeethPs.Length - 1;i++) 
            {
                if(lisLPositions.IndexOf(lostTeethPs[i])<0)
                    lisLPositions.Add(lostTeethPs[i]);
            }

            // Default string sort orders equal-length digit codes by quadrant then tooth, so
            // "21","11","13" becomes "11","13","21".
            lisLPositions.Sort();

            teethPs = new string[lisLPositions.Count];   
            
            for (int i = 0; i <= lisLPositions.Count-1; i++)
            { 
                teethPs[i]=lisLPositions[i];
            }

            
            // Marking works as in the lost-teeth overload, but because lost codes are now in the
            // list, every lost tooth can be drawn in red.
            for (int j = 0; j <= teethPs.Length - 1; j++)
            {
                bool flag1 = false;
                for (int k = 0; k <= lostTeethPs.Length - 1; k++)
                {
                    if (lostTeethPs[k] == teethPs[j])
                    {
                        flag1 = true;
                    }
                }

                if (flag1)
                {
                    teethPs[j] = teethPs[j] + "1";
                }
                else
                {
                    teethPs[j] = teethPs[j] + "0";
                }

                // Any real tooth, lost ones included, sets flag false.
                if (int.Parse(teethPs[j].Substring(0, 1)) < 5)
                {
                    flag = false;
                }
            }        
            teethPositionStr = string.Join("/", teethPs);
            if (flag && lostTeethPositionStr != "")
            {
                string teethP = lostTeethPositionStr + "/";
                teethP = teethP.Replace("/", "1/");                
                teethPositionStr = teethP + teethPositionStr;
            }

            Pen bp = new Pen(Color.Black);
            Font drawFont = new Font("宋体", fontsize, FontStyle.Regular);
            StringFormat drawFormat = new StringFormat();
            StringFormat pdrawFormat = new StringFormat();
            StringFormat drawFormat2 = new StringFormat();
            
            drawFormat.Alignment = StringAlignment.Near;
            drawFormat.LineAlignment = StringAlignment.Center;

            pdrawFormat.Alignment = StringAlignment.Far;
            pdrawFormat.LineAlignment = StringAlignment.Far;
            
            drawFormat2.Alignment = StringAlignment.Center;
            drawFormat2.LineAlignment = StringAlignment.Center;

            Interval = H / 10;
            // After marking, each tooth token carries its lost marker as character 2.
            string[] teethPs2 = teethPositionStr.Trim() == "" ? new string[0] : teethPositionStr.Split('/');

            foreach (string t in teethPs2)
            {
                switch (t.Substring(0, 1))
                {
                    case "1":
                        // A slot still holding ' ' takes the token as is. An occupied slot, from a
                        // repeated code, is overwritten by the token plus ',', which later means
                        // the digit is drawn twice. Teeth "11/11" leave "110," in the slot.
                        if (t1[t1.Length - int.Parse(t.Substring(1, 1))] == " ")
                        { t1[t1.Length - int.Parse(t.Substring(1, 1))] = t; }
                        else
                        { t1[t1.Length - int.Parse(t.Substring(1, 1))] = t+","; }
                        break;

                    case "2":
                        if (t2[int.Parse(t.Substring(1, 1)) - 1] == " ")
                        { t2[int.Parse(t.Substring(1, 1)) - 1] = t; }
                        else
                        { t2[int.Parse(t.Substring(1, 1))- 1] = t+","; }
                        break;

                    case "3":
                        if (t3[int.Parse(t.Substring(1, 1)) - 1] == " ")
                        { t3[int.Parse(t.Substring(1, 1)) - 1] = t; }
                        else
                        { t3[int.Parse(t.Substring(1, 1)) - 1] = t + ","; }
                        break;

                    case "4":
                        if (t4[t4.Length - int.Parse(t.Substring(1, 1))] == " ")
                        { t4[t4.Length - int.Parse(t.Substring(1, 1))] = t; }
                        else
                        { t4[t4.Length - int.Parse(t.Substring(1, 1))] = t+","; }
                        break;

                    case "5":
                        // Label codes switch the jaw labels on exactly as in the other overloads.
                        shangh = "上颌";
                        break;

                    case "6":
                        xiah = "下颌";
                        break;
                }
            }

            //画线
            g.DrawLine(bp, X + Interval, Y + H / 2, X + W - Interval, Y + H / 2);
            // Cross lines use the same geometry as the lost-teeth chart.
            g.DrawLine(bp, X + W / 2, Y + Interval, X + W / 2, Y + H - Interval);

            //画文字
            int spaceX = 2;
            // One offset per quadrant, because packing moves each quadrant's cells independently.
            int spaceX2 = 2;
            int spaceX3 = 2;
            int spaceX4 = 2;
            
            Brush toothColor = Brushes.Black;

            for (int i = 0; i <= 7; i++)
            {
                // Empty slots skip the marking, bridge check and digit reduction.
                if (t1[Math.Abs(i - 7)].Trim() != "")
                {
                    // A repeated red tooth gets red lines across two cells: the current one and
                    // the next one outward, where its second digit goes.
                    if (t1[Math.Abs(i - 7)].Substring(2, 1) == "1" && t1[Math.Abs(i - 7)].IndexOf(",") >= 0)
                    {
                        toothColor = Brushes.Red;
                        g.DrawLine(Pens.Red, X + W / 2 - spaceX - pfontsize, Y + H / 4 - 2, X + W / 2 - spaceX, Y + H / 4 - 2);
                        g.DrawLine(Pens.Red, X + W / 2 - spaceX - pfontsize - pfontsize, Y + H / 4 - 2, X + W / 2 - spaceX - pfontsize, Y + H / 4 - 2);
                    }
                    else if (t1[Math.Abs(i - 7)].Substring(2, 1) == "1" && t1[Math.Abs(i - 7)].IndexOf(",") < 0)
                    {
                        toothColor = Brushes.Red;
                        g.DrawLine(Pens.Red, X + W / 2 - spaceX - pfontsize, Y + H / 4 - 2, X + W / 2 - spaceX, Y + H / 4 - 2);
                    }

                    // Bridge check: the tooth code, taken as its first two characters, lies
                    // between a range's two ends in either order. For "1412", codes 12, 13 and 14
                    // match through the second clause. The break stops at the first matching
                    // range, and Convert.ToInt64 throws on non-digits.
                    for (int j = 0; j <= 7; j++)
                    {
                        if (!bridgePostions[j].Equals(" "))
                        {
                            if ((Convert.ToInt64(bridgePostions[j].Substring(0, 2)) <= Convert.ToInt64(t1[Math.Abs(i - 7)].Substring(0, 2)) && ( Convert.ToInt64(t1[Math.Abs(i - 7)].Substring(0, 2)) <= Convert.ToInt64(bridgePostions[j].Substring(2, 2))) )|| ( Convert.ToInt64(bridgePostions[j].Substring(0, 2)) >= Convert.ToInt64(t1[Math.Abs(i - 7)].Substring(0, 2)) && Convert.ToInt64(t1[Math.Abs(i - 7)].Substring(0, 2)) >= Convert.ToInt64(bridgePostions[j].Substring(2, 2))))
                            {
                                flag2 = true;
                                break;
                            }
                        }
                    }
                    // A ',' token becomes its digit twice, so "110," becomes "11"; otherwise only
                    // the digit is kept.
                    if (t1[Math.Abs(i - 7)].IndexOf(",") >= 0)
                    {
                        t1[Math.Abs(i - 7)] = t1[Math.Abs(i - 7)].Substring(1, 1) + t1[Math.Abs(i - 7)].Substring(1, 1);
                    }
                    else
                    {
                        t1[Math.Abs(i - 7)] = t1[Math.Abs(i - 7)].Substring(1, 1);
                    }
                }
                if (flag2)
                {
                    // The bridge line sits at H/4 - 6, four pixels above the red line, and covers
                    // only the current cell. Clearing flag2 keeps it from carrying into the next
                    // quadrant.
                    g.DrawLine(Pens.Black, X + W / 2 - spaceX - pfontsize, Y + H / 4 -6 , X + W / 2 - spaceX, Y + H / 4 -6);                    
                    flag2 = false;
                }
                
                // Two digits: the first goes in the current cell, then spaceX moves one cell
                // outward for the second. The extra step is kept, so later teeth in this quadrant
                // shift outward one cell.
                if (t1[Math.Abs(i - 7)].Length == 2)
                {
                    g.DrawString(t1[Math.Abs(i - 7)].Substring(0, 1), drawFont, toothColor, new RectangleF(X + W / 2 - spaceX - pfontsize, Y, pfontsize, H / 2), drawFormat2);//左上//1，7
                    spaceX += pfontsize;
                    g.DrawString(t1[Math.Abs(i - 7)].Substring(1, 1), drawFont, toothColor, new RectangleF(X + W / 2 - spaceX - pfontsize, Y, pfontsize, H / 2), drawFormat2);//左上//1，7
                }
                else if (t1[Math.Abs(i - 7)].Length == 1 && t1[Math.Abs(i - 7)] != " ")
                {
                    g.DrawString(t1[Math.Abs(i - 7)], drawFont, toothColor, new RectangleF(X + W / 2 - spaceX - pfontsize, Y, pfontsize, H / 2), drawFormat2);//左上//1，7
                }
                else
                {
                    // An empty slot steps back one cell, so the loop-end increment cancels it and
                    // the next tooth lands in this same cell. With only "13" in quadrant 1, tooth
                    // 3 is drawn in the cell next to the midline.
                    spaceX -= pfontsize;
                }

                toothColor = Brushes.Black;
                if (t2[i].Trim() != "")
                {
                    // The upper-right doubled case covers the current cell and the one to its
                    // right.
                    if (t2[i].Substring(2, 1) == "1" && t2[i].IndexOf(",") >= 0)
                    {
                        toothColor = Brushes.Red;
                        g.DrawLine(Pens.Red, X + W / 2 + spaceX2, Y + H / 4 - 2, X + W / 2 + spaceX2 + pfontsize, Y + H / 4 - 2);
                        g.DrawLine(Pens.Red, X + W / 2 + spaceX2 + pfontsize, Y + H / 4 - 2, X + W / 2 + spaceX2 + pfontsize + pfontsize, Y + H / 4 - 2);
                    }
                    else if (t2[i].Substring(2, 1) == "1" && t2[i].IndexOf(",") < 0)
                    {
                        toothColor = Brushes.Red;
                        g.DrawLine(Pens.Red, X + W / 2 + spaceX2, Y + H / 4 - 2, X + W / 2 + spaceX2 + pfontsize, Y + H / 4 - 2);
                    }
                   
                    for (int j = 0; j <= 7; j++)
                    {
                        if (!bridgePostions[j].Equals(" "))
                        {
                            // Same range test as the upper left, applied to the right-upper tooth
                            // code.
                            if ((Convert.ToInt64(bridgePostions[j].Substring(0, 2)) <= Convert.ToInt64(t2[i].Substring(0, 2)) && Convert.ToInt64(t2[i].Substring(0, 2)) <= Convert.ToInt64(bridgePostions[j].Substring(2, 2))) || (Convert.ToInt64(bridgePostions[j].Substring(0, 2)) >= Convert.ToInt64(t2[i].Substring(0, 2)) && Convert.ToInt64(t2[i].Substring(0, 2)) >= Convert.ToInt64(bridgePostions[j].Substring(2, 2))))
                            {
                                flag2 = true;
                                break;
                            }
                        }
                    }
                    if (t2[i].IndexOf(",") >= 0)
                    {
                        t2[i] = t2[i].Substring(1, 1) + t2[i].Substring(1, 1);
                    }
                    else
                    {
                        t2[i] = t2[i].Substring(1, 1);
                    }                    
                }
                if (flag2)
                {
                    // Upper-right bridge line, at the same height as the upper-left one.
                    g.DrawLine(Pens.Black, X + W / 2 + spaceX2, Y + H / 4 - 6, X + W / 2 + spaceX2 + pfontsize, Y + H / 4 - 6);                    
                    flag2 = false;
                }                
                if (t2[i].Length == 2)
                {
                    g.DrawString(t2[i].Substring(0, 1), drawFont, toothColor, new RectangleF(X + W / 2 + spaceX2, Y, pfontsize, H / 2), drawFormat2);//右上
                    // The second digit of a repeated tooth goes one cell further right, and the
                    // offset stays advanced.
                    spaceX2 += pfontsize;
                    g.DrawString(t2[i].Substring(1, 1), drawFont, toothColor, new RectangleF(X + W / 2 + spaceX2, Y, pfontsize, H / 2), drawFormat2);//右上
                }
                else if (t2[i].Length == 1 && t2[i] != " ")
                {
                    g.DrawString(t2[i] , drawFont, toothColor, new RectangleF(X + W / 2 + spaceX2, Y, pfontsize, H / 2), drawFormat2);//右上
                }
                else
                {
                    // Cancels the loop-end step so empty right-upper slots take no room.
                    spaceX2 -= pfontsize;
                }
                
                toothColor = Brushes.Black;

                if (t3[i].Trim() != "")
                {
                    if (t3[i].Substring(2, 1) == "1" && t3[i].IndexOf(",") >= 0)
                    {
                        toothColor = Brushes.Red;
                        // The lower-right doubled case covers two cells at the lower red-line
                        // height.
                        g.DrawLine(Pens.Red, X + W / 2 + spaceX3, Y + 3 * H / 4 - 2, X + W / 2 + spaceX3 + pfontsize, Y + 3 * H / 4 - 2);
                        g.DrawLine(Pens.Red, X + W / 2 + spaceX3 + pfontsize, Y + 3 * H / 4 - 2, X + W / 2 + spaceX3 + pfontsize + pfontsize, Y + 3 * H / 4 - 2);
                    }
                    else if (t3[i].Substring(2, 1) == "1" && t3[i].IndexOf(",") < 0)
                    {
                        toothColor = Brushes.Red;
                        g.DrawLine(Pens.Red, X + W / 2 + spaceX3, Y + 3 * H / 4 - 2, X + W / 2 + spaceX3 + pfontsize, Y + 3 * H / 4 - 2);
                    }
                    for (int j = 0; j <= 7; j++)
                    {
                        if (!bridgePostions[j].Equals(" "))
                        {
                            if ((Convert.ToInt64(bridgePostions[j].Substring(0, 2)) <= Convert.ToInt64(t3[i].Substring(0, 2)) && Convert.ToInt64(t3[i].Substring(0, 2)) <= Convert.ToInt64(bridgePostions[j].Substring(2, 2))) || (Convert.ToInt64(bridgePostions[j].Substring(0, 2)) >= Convert.ToInt64(t3[i].Substring(0, 2)) && Convert.ToInt64(t3[i].Substring(0, 2)) >= Convert.ToInt64(bridgePostions[j].Substring(2, 2))))
                            {
                                flag2 = true;
                                break;
                            }
                        }
                    }
                    if (t3[i].IndexOf(",") >= 0)
                    {
                        t3[i] = t3[i].Substring(1, 1) + t3[i].Substring(1, 1);
                    }
                    else
                    {
                        t3[i] = t3[i].Substring(1, 1);
                    }
                }
                if (flag2)
                {
                    // Lower-arch bridge lines go at 3H/4 + 2, four pixels below the red line,
                    // mirroring the upper arch.
                    g.DrawLine(Pens.Black, X + W / 2 + spaceX3, Y + 3 * H / 4 + 2, X + W / 2 + spaceX3 + pfontsize, Y + 3 * H / 4 + 2);                    
                    flag2 = false; 
                }
                
                if (t3[i].Length == 2)
                {
                    g.DrawString(t3[i].Substring(0, 1), drawFont, toothColor, new RectangleF(X + W / 2 + spaceX3, Y + H / 2, pfontsize, H / 2), drawFormat2);//右下
                    spaceX3 += pfontsize;
                    g.DrawString(t3[i].Substring(1, 1), drawFont, toothColor, new RectangleF(X + W / 2 + spaceX3, Y + H / 2, pfontsize, H / 2), drawFormat2);//右下
                }
                else if (t3[i].Length == 1 && t3[i] != " ")
                {
                    g.DrawString(t3[i], drawFont, toothColor, new RectangleF(X + W / 2 + spaceX3, Y + H / 2, pfontsize, H / 2), drawFormat2);//右下
                }
                else
                {
                    spaceX3 -= pfontsize;
                }
                
                toothColor = Brushes.Black;
                
                if (t4[Math.Abs(i - 7)].Trim() != "")
                {
                    if (t4[Math.Abs(i - 7)].Substring(2, 1) == "1" && t4[Math.Abs(i - 7)].IndexOf(",") >= 0)
                    {
                        toothColor = Brushes.Red;
                        // The lower-left doubled case extends leftward, matching where the second
                        // digit is drawn.
                        g.DrawLine(Pens.Red, X + W / 2 - spaceX4 - pfontsize, Y + 3 * H / 4 - 2, X + W / 2 - spaceX4, Y + 3 * H / 4 - 2);
                        g.DrawLine(Pens.Red, X + W / 2 - spaceX4 - pfontsize - pfontsize, Y + 3 * H / 4 - 2, X + W / 2 - spaceX4 - pfontsize, Y + 3 * H / 4 - 2);
                    }
                    else if (t4[Math.Abs(i - 7)].Substring(2, 1) == "1" && t4[Math.Abs(i - 7)].IndexOf(",") < 0)
                    {
                        toothColor = Brushes.Red;
                        g.DrawLine(Pens.Red, X + W / 2 - spaceX4 - pfontsize, Y + 3 * H / 4 - 2, X + W / 2 - spaceX4, Y + 3 * H / 4 - 2);
                    }

                    for (int j = 0; j <= 7; j++)
                    {
                        if (!bridgePostions[j].Equals(" "))
                        {
                            if ((Convert.ToInt64(bridgePostions[j].Substring(0, 2)) <= Convert.ToInt64(t4[Math.Abs(i - 7)].Substring(0, 2)) && Convert.ToInt64(t4[Math.Abs(i - 7)].Substring(0, 2)) <= Convert.ToInt64(bridgePostions[j].Substring(2, 2))) || (Convert.ToInt64(bridgePostions[j].Substring(0, 2)) >= Convert.ToInt64(t4[Math.Abs(i - 7)].Substring(0, 2)) && Convert.ToInt64(t4[Math.Abs(i - 7)].Substring(0, 2)) >= Convert.ToInt64(bridgePostions[j].Substring(2, 2))))
                            {
                                flag2 = true;
                                break;
                            }
                        }
                    }
                    if (t4[Math.Abs(i - 7)].IndexOf(",") >= 0)
                    {
                        t4[Math.Abs(i - 7)] = t4[Math.Abs(i - 7)].Substring(1, 1) + t4[Math.Abs(i - 7)].Substring(1, 1);
                    }
                    else
                    {
                        t4[Math.Abs(i - 7)] = t4[Math.Abs(i - 7)].Substring(1, 1);
                    }                   
                }
                if (flag2)
                {
                    // Lower-left bridge line, at the same height as the lower right.
                    g.DrawLine(Pens.Black, X + W / 2 - spaceX4 - pfontsize, Y + 3 * H / 4 + 2, X + W / 2 - spaceX4, Y + 3 * H / 4 + 2);                    
                    flag2 = false;
                }
                if (t4[Math.Abs(i - 7)].Length == 2)
                {
                    g.DrawString(t4[Math.Abs(i - 7)].Substring(0, 1), drawFont, toothColor, new RectangleF(X + W / 2 - spaceX4 - pfontsize, Y + H / 2, pfontsize, H / 2), drawFormat2);//左下
                    // spaceX4 steps outward for the second digit, shifting later lower-left teeth
                    // by one cell.
                    spaceX4 += pfontsize;
                    g.DrawString(t4[Math.Abs(i - 7)].Substring(1, 1), drawFont, toothColor, new RectangleF(X + W / 2 - spaceX4 - pfontsize, Y + H / 2, pfontsize, H / 2), drawFormat2);//左下
                }
                else if (t4[Math.Abs(i - 7)].Length == 1 && t4[Math.Abs(i - 7)] != " ")
                {
                    g.DrawString(t4[Math.Abs(i - 7)], drawFont, toothColor, new RectangleF(X + W / 2 - spaceX4 - pfontsize, Y + H / 2, pfontsize, H / 2), drawFormat2);//左下
                }
                else
                {
                    // Cancels the loop-end step for an empty lower-left slot.
                    spaceX4 -= pfontsize;
                }
                
                toothColor = Brushes.Black;

                // With the step-backs and extra steps above, the teeth drawn in each quadrant fill
                // consecutive cells outward from the midline.
                spaceX += pfontsize;
                spaceX2 += pfontsize;
                spaceX3 += pfontsize;
                spaceX4 += pfontsize;
            }

            if (shangh != "")
            {
                // The labels are placed exactly as in the lost-teeth chart.
                g.DrawString(shangh, drawFont, Brushes.Black, new RectangleF(X + W, Y, fontsize * 4, H / 2), drawFormat);
            }
            if (xiah != "")
            {
                g.DrawString(xiah, drawFont, Brushes.Black, new RectangleF(X + W, Y + H / 2, fontsize * 4, H / 2), drawFormat);
            }
            // Disposes only the objects this method created; the caller keeps the Graphics.
            bp.Dispose(); drawFont.Dispose(); drawFormat.Dispose(); pdrawFormat.Dispose(); drawFormat2.Dispose();

           
        }
    }
}
