// Test helper: drags the real pointer of the X display (XTest, under Xvfb), so a form gets the
// events that a user's drag gives it.
using System;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Threading;
using System.Windows.Forms;

public static class Pointer
{
    [DllImport("libX11.so.6")] static extern IntPtr XOpenDisplay(string name);
    [DllImport("libX11.so.6")] static extern int XSync(IntPtr display, bool discard);
    [DllImport("libX11.so.6")] static extern int XCloseDisplay(IntPtr display);
    [DllImport("libXtst.so.6")] static extern int XTestFakeMotionEvent(IntPtr display, int screen, int x, int y, ulong delay);
    [DllImport("libXtst.so.6")] static extern int XTestFakeButtonEvent(IntPtr display, uint button, bool press, ulong delay);

    /// <summary>Presses the pointer in the middle of c's client area, moves it by dx, dy and releases it.</summary>
    public static void Drag(Control c, int dx, int dy)
    {
        IntPtr x = XOpenDisplay(null);
        Point p = c.PointToScreen(new Point(c.ClientSize.Width / 2, c.ClientSize.Height / 2));
        XTestFakeMotionEvent(x, -1, p.X, p.Y, 0);
        Handle(x);
        XTestFakeButtonEvent(x, 1, true, 0);
        Handle(x);
        XTestFakeMotionEvent(x, -1, p.X + dx, p.Y + dy, 0);
        Handle(x);
        XTestFakeButtonEvent(x, 1, false, 0);
        Handle(x);
        XCloseDisplay(x);
    }

    /// <summary>Waits for the X server to send the event on and lets the window handle it.</summary>
    static void Handle(IntPtr display)
    {
        XSync(display, false);
        for (int i = 0; i < 5; i++) { Thread.Sleep(20); Application.DoEvents(); }
    }
}
