using System;
using System.Drawing;

// Colour tests for the drawing tests: does any pixel in a box [x0..x1] x [y0..y1] match?
static class Pixels
{
    public static bool Red(Color c) => c.R > 150 && c.G < 100 && c.B < 100;
    public static bool Blue(Color c) => c.B > 180 && c.R < 120;
    public static bool Dark(Color c) => c.R < 100 && c.G < 100 && c.B < 100;
    public static bool Ink(Color c) => c.R < 200 || c.G < 200 || c.B < 200;

    public static bool Any(Bitmap b, int x0, int x1, int y0, int y1, Func<Color, bool> match)
    {
        for (int x = x0; x <= x1; x++)
            for (int y = y0; y <= y1; y++)
                if (match(b.GetPixel(x, y))) return true;
        return false;
    }

    public static bool Any(Bitmap b, Func<Color, bool> match) => Any(b, 0, b.Width - 1, 0, b.Height - 1, match);
}
