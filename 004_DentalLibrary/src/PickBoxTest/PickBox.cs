using System;
using System.Windows.Forms;
using System.Drawing;

namespace PickBoxTest
{
    /// <summary>
    /// Draws eight small labels around one selected control. Dragging a label resizes the control,
    /// and dragging the control moves it. One instance tracks one selection at a time and reuses
    /// the same labels.
    /// </summary>
    public class PickBox
    {
        private Color BOX_COLOR = Color.White;
        private const int BOX_SIZE = 4;
        private const int MIN_SIZE = 2;
        ContainerControl m_container;
        Control m_control;
        /// <summary>
        /// Index order runs clockwise from top-left: 0 top-left, 1 top-middle, 2 top-right, 3
        /// right-middle, 4 bottom-right, 5 bottom-middle, 6 bottom-left, 7 left-middle. arrArrow,
        /// MoveHandles and lbl_MouseMove all depend on this order.
        /// </summary>
        Label[] lbl = new Label[8];
        int startl, startt, startw, starth, startx, starty;
        bool dragging = false;
        Cursor oldCursor;
        public int LineH = 0;
        public int LineW = 0;

    Cursor[] arrArrow = {Cursors.SizeNWSE,Cursors.SizeNS,
                            Cursors.SizeNESW,Cursors.SizeWE,
                            Cursors.SizeNWSE,Cursors.SizeNS,
                            Cursors.SizeNESW,Cursors.SizeWE};


    /// <summary>
    /// This is static, so the show-or-hide toggle in ctl_MouseUp is shared by every PickBox
    /// instance.
    /// </summary>
    public   static bool ISFirstUp = false; 

        public PickBox()
        {
            for (int i = 0; i < 8; i++)
            {
                lbl[i] = new Label();
                // lbl_MouseMove reads TabIndex to tell which handle is being dragged.
                lbl[i].TabIndex = i;
                lbl[i].FlatStyle = FlatStyle.Flat;
                lbl[i].BorderStyle = BorderStyle.FixedSingle;
                lbl[i].BackColor = BOX_COLOR;
                lbl[i].Cursor = arrArrow[i];
                lbl[i].Text = "";
                lbl[i].BringToFront();
                //Add event handlers to handle the dragging of the label controls.
                lbl[i].MouseDown +=new MouseEventHandler(lbl_MouseDown);
                lbl[i].MouseMove += new MouseEventHandler(lbl_MouseMove);
                lbl[i].MouseUp += new MouseEventHandler(lbl_MouseUp);
                
            }
        }

        //-- Call this method, passing.any Control that will have the PickBox behavior
        public void WireControl(Control ctl)
        {
            // Each call adds another Click handler, so wiring the same control twice runs
            // SelectControl twice per click.
            ctl.Click +=new EventHandler(SelectControl);
        }

        private void SelectControl(object sender, EventArgs e)
        {
            if (m_control != null)
            {
                // The handlers are detached with new delegates, which still match the attached
                // ones because they share target and method.
                m_control.Cursor = oldCursor;
                m_control.MouseDown -= new MouseEventHandler(ctl_MouseDown);
                m_control.MouseMove -= new MouseEventHandler(ctl_MouseMove);
                m_control.MouseUp -= new MouseEventHandler(ctl_MouseUp);
                m_control = null;
            }

            //-- Track the current selected control
            m_control = (Control)sender;


            //-- Add MouseDown, MouseMove and MouseUp events that will drag the whole control
            m_control.MouseDown +=new MouseEventHandler(ctl_MouseDown);
            m_control.MouseMove +=new MouseEventHandler(ctl_MouseMove);
            m_control.MouseUp +=new MouseEventHandler(ctl_MouseUp);

            //-- Add the handles to the parent of the control
            for (int i = 0; i < 8; i++)
            {
                // The handles go into the control's parent so they share its coordinates, which
                // means the control must have a parent. Adding them to a different parent takes
                // them out of the old one.
                m_control.Parent.Controls.Add(lbl[i]);
                lbl[i].BringToFront();
            }

          
            MoveHandles();
            ShowHandles();

            ////-- Set the cursor for the control
            oldCursor = m_control.Cursor;
            m_control.Cursor = Cursors.SizeAll;

            if (m_control.GetType().Name == "Label" || m_control.Text=="line")
            {
                m_control.BringToFront();
            }
        }

        /// <summary>
        /// //-- Remove the handles, if a contol is actually remove from the parent
        /// </summary>
        public void Remove()
        {
            HideHandles();
            // A control must have been selected first, because m_control is dereferenced here.
            m_control.Cursor = oldCursor;
        }

        private void ShowHandles()
        {
            if (m_control != null)
            {
                for (int i = 0; i < 8; i++)
                {
                    lbl[i].Visible = true;   //Show is missing when attached to parent
                }
            }
        }

        private void HideHandles()
        {
            for (int i = 0; i < 8; i++)
            {
                lbl[i].Visible = false;
            }
        }

        /// <summary>
        /// /-- Moves and sizes each box
        /// </summary>
        private void MoveHandles()
        {
            // The box is widened by BOX_SIZE and shifted left and up by the same amount. Example:
            // Left 100, Top 50, Width 60, Height 20 puts the top-left handle at (97, 47),
            // top-middle at (128, 47) and bottom-right at (159, 69), each 4 by 4.
            int leftCtl = m_control.Left - BOX_SIZE;
            int topCtl = m_control.Top - BOX_SIZE;
            int widthCtl = m_control.Width + BOX_SIZE;
            int heightCtl = m_control.Height + BOX_SIZE;

            int boxOffset = 1;
            int[] arrLeft = { 
                              leftCtl + boxOffset,
                              leftCtl + widthCtl / 2, 
                              leftCtl + widthCtl - boxOffset,
                              leftCtl + widthCtl - boxOffset,
                              leftCtl + widthCtl - boxOffset,
                              leftCtl + widthCtl / 2,
                              leftCtl + boxOffset, 
                              leftCtl + boxOffset,
                          };
            int[] arrTop = { 
                              topCtl + boxOffset,
                              topCtl + boxOffset,
                              topCtl + boxOffset,
                              topCtl + heightCtl / 2,
                              topCtl + heightCtl - boxOffset,
                              topCtl + heightCtl - boxOffset,
                              topCtl + heightCtl - boxOffset,
                              topCtl + heightCtl / 2
                         };

            //-- Move each box
            for (int i = 0; i < 8; i++)
            {
                lbl[i].SetBounds(arrLeft[i], arrTop[i],BOX_SIZE, BOX_SIZE);
            }
        }

        /// <summary>
        /// //-- Event Handlers for resizing
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void lbl_MouseDown(object sender, MouseEventArgs e)
        {
            // The start bounds and the pointer's screen position are kept: each move adds the
            // distance the pointer has moved since this press to these values.
            dragging = true;
            startx = Control.MousePosition.X;
            starty = Control.MousePosition.Y;
            startl = m_control.Left;
            startt = m_control.Top;
            startw = m_control.Width;
            starth = m_control.Height;
            HideHandles();
        }

        private void lbl_MouseMove(object sender, MouseEventArgs e)
        {
            //-- Get current left, top and width so that those won't be changed by each case statement
            int left = m_control.Left;
            int width = m_control.Width;
            int top = m_control.Top;
            int height = m_control.Height;
            // LineH and LineW hold the size from before this event applies its change.
            LineH = m_control.Height;
            LineW = m_control.Width;
            if (dragging)
            {

                Label lbl = (Label)sender;
                // e.X and e.Y become that distance: the handle is hidden now, and under Mono the
                // event's own coordinates are then no longer relative to it.
                e = new MouseEventArgs(e.Button, e.Clicks, Control.MousePosition.X - startx, Control.MousePosition.Y - starty, e.Delta);

                //-- Each label has a unique tabIndex to identify itself, top-left to bottom-left clockwise
                //-- With each move event recalc the new size using the start* and the e.X(Y) offsets from current position
                switch (lbl.TabIndex)
                {

                    case 0:
                        // The left edge can move right only to two pixels short of the starting
                        // right edge. Example: startl 100, startw 60 and e.X 70 give left 158.
                        left = (startl + e.X < startl + startw - MIN_SIZE) ? startl + e.X : startl + startw - MIN_SIZE;
                        top = (startt + e.Y < startt + starth - MIN_SIZE) ? startt + e.Y : startt + starth - MIN_SIZE;
                        width = startl + startw - left;
                        height = startt + starth - top;
                        break;
                    case 1:
                        top = (startt + e.Y < startt + starth - MIN_SIZE) ? startt + e.Y : startt + starth - MIN_SIZE;
                        height = startt + starth - top;
                        break;
                    case 2:
                        width = (startw + e.X > MIN_SIZE) ? startw + e.X : MIN_SIZE;
                        top = (startt + e.Y < startt + starth - MIN_SIZE) ? startt + e.Y : startt + starth - MIN_SIZE;
                        height = startt + starth - top;
                        break;
                    case 3:
                        width = (startw + e.X > MIN_SIZE) ? startw + e.X : MIN_SIZE;
                        break;
                    case 4:
                        width = (startw + e.X > MIN_SIZE) ? startw + e.X : MIN_SIZE;
                        height = (starth + e.Y > MIN_SIZE) ? starth + e.Y : MIN_SIZE;
                        break;
                    case 5:
                        height = (starth + e.Y > MIN_SIZE) ? starth + e.Y : MIN_SIZE;
                        break;
                    case 6:
                        left = (startl + e.X < startl + startw - MIN_SIZE) ? startl + e.X : startl + startw - MIN_SIZE;
                        width = startl + startw - left;
                        height = (starth + e.Y > MIN_SIZE) ? starth + e.Y : MIN_SIZE;
                        break;
                    case 7:
                        left = (startl + e.X < startl + startw - MIN_SIZE) ? startl + e.X : startl + startw - MIN_SIZE;
                        width = startl + startw - left;
                        break;
                }

                // Left and top are kept at zero or more. Width and height are not limited to the
                // parent.
                left = (left < 0) ? 0 : left;
                top = (top < 0) ? 0 : top;

                m_control.SetBounds(left, top, width, height);
                

            }
        }

        private void lbl_MouseUp(object sender, MouseEventArgs e)
        {

            dragging = false;
            MoveHandles();
            // After a resize, the handles reappear only on a left-button release.
            if (e.Button == MouseButtons.Left)
            {
                ShowHandles();
            }
        }

        //-- Event handlers to move the control
        private void ctl_MouseDown(object sender, MouseEventArgs e)
        {

            // The grab point is stored relative to the control. As the control moves under the
            // cursor, e.X minus startx stays the distance still to move.
            startx = e.X;
            starty = e.Y;
            HideHandles();
            dragging = true;

        }

        private void ctl_MouseMove(object sender, MouseEventArgs e)
        {

            if (dragging)
            {

                int left = m_control.Left + e.X - startx;
                int top = m_control.Top + e.Y - starty;
                int width = m_control.Width;
                int height = m_control.Height;

                //-- Without these checks you can .Hide() the control by moving too fast
                //-- ? is shorthand for if else
                left = (left < 0) ? 0 : (left + width > m_control.Parent.ClientRectangle.Width) ? m_control.Parent.ClientRectangle.Width - width : left;
                top = (top < 0) ? 0 : (top + height > m_control.Parent.ClientRectangle.Height) ? m_control.Parent.ClientRectangle.Height - height : top;

                m_control.Left = left;
                m_control.Top = top;

            }
        }

        private void ctl_MouseUp(object sender, MouseEventArgs e)
        {

            MoveHandles();
            // A left-button release shows the handles and the next release hides them. Any other
            // button hides them and resets the toggle.
            if (ISFirstUp == false && e.Button == MouseButtons.Left)
            {
                ShowHandles();
                ISFirstUp = true;
            }
            else
            {
                HideHandles();
                ISFirstUp = false;
            }
            dragging = false;
        }


    }
}
