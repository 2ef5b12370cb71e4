/*
 * Tests PickBox's eight sizing handles on a 60 x 20 label at (100, 50) inside a shown 300 x 200
 * form. The constructor wires the label, clears PickBox.ISFirstUp and raises a click, so every
 * test starts with the label selected. The protected On* methods are called through reflection
 * instead of real input.
 */
using System;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using PickBoxTest;
using Xunit;

public class PickBoxTests : IDisposable
{
    readonly Form form = new Form { ClientSize = new Size(300, 200) };
    readonly Label target = new Label { Text = "x", AutoSize = false, Bounds = new Rectangle(100, 50, 60, 20) };

    public PickBoxTests()
    {
        form.Controls.Add(target);
        new PickBox().WireControl(target);
        form.Show();
        PickBox.ISFirstUp = false;
        Raise(target, "OnClick", EventArgs.Empty);
    }

    public void Dispose() => form.Dispose();

    static void Raise(Control c, string method, EventArgs e) =>
        typeof(Control).GetMethod(method, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(c, new object[] { e });

    static MouseEventArgs At(int x, int y) => new MouseEventArgs(MouseButtons.Left, 1, x, y, 0);

    /// <summary>
    /// Handles are the form's other labels, ordered by TabIndex so that index 0 is top-left, 1 is
    /// top-middle and 4 is bottom-right.
    /// </summary>
    Label[] Handles() => form.Controls.OfType<Label>().Where(l => l != target).OrderBy(l => l.TabIndex).ToArray();

    [Fact]
    public void ClickShowsEightHandlesAroundTheControl()
    {
        var h = Handles();
        Assert.Equal(8, h.Length);
        Assert.All(h, l => Assert.True(l.Visible));
        // Each 4 x 4 handle starts 3 px before its point: the corner (100, 50) gives (97, 47), and
        // the bottom-right corner (160, 70) gives (159, 69).
        Assert.Equal(new Rectangle(97, 47, 4, 4), h[0].Bounds);   // top-left
        Assert.Equal(new Rectangle(128, 47, 4, 4), h[1].Bounds);  // top-middle
        Assert.Equal(new Rectangle(159, 69, 4, 4), h[4].Bounds);  // bottom-right
    }

    [Fact]
    public void DragMovesTheControlButNotOutOfItsParent()
    {
        Raise(target, "OnMouseDown", At(10, 10));
        Assert.All(Handles(), l => Assert.False(l.Visible));
        Raise(target, "OnMouseMove", At(30, 25));
        // Moving from (10, 10) to (30, 25) shifts the label by (20, 15), from (100, 50) to (120,
        // 65).
        Assert.Equal(new Point(120, 65), target.Location);
        Raise(target, "OnMouseMove", At(1000, 1000));
        // The location is clamped to 300 - 60 = 240 and 200 - 20 = 180 so the label stays inside
        // the form.
        Assert.Equal(new Point(240, 180), target.Location);
        Raise(target, "OnMouseUp", At(1000, 1000));
        Assert.True(Handles()[0].Visible);
        // After mouse-up the handles are placed again around the new bounds: 240 - 3 = 237.
        Assert.Equal(new Point(237, 177), Handles()[0].Location);
    }

    [Fact]
    public void HandleDragsResizeAndKeepTheOppositeEdge()
    {
        var h = Handles();
        Pointer.Drag(h[4], 15, 10);
        // The bottom-right drag of (15, 10) grows the size from 60 x 20 to 75 x 30 and leaves the
        // top-left where it was.
        Assert.Equal(new Rectangle(100, 50, 75, 30), target.Bounds);

        // Top-left: right edge (175) and bottom edge (80) stay where they are.
        Pointer.Drag(h[0], 10, 5);
        // The left edge moves to 110 and the width becomes 175 - 110 = 65; the top moves to 55 and
        // the height becomes 80 - 55 = 25.
        Assert.Equal(new Rectangle(110, 55, 65, 25), target.Bounds);
        Assert.Equal(new Point(107, 52), h[0].Location);
    }
}
