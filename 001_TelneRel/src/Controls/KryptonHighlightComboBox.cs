/*
 * Raises DropdownItemSelected while the pointer moves over items in a Krypton combo box's open
 * list, reporting the hovered index and its bounds. OnDropDown sends a message to the inner combo
 * box that fills COMBOBOXINFO, then subclasses the list window found in it with a DropdownWindow.
 * After each mouse move or scroll, that window reads the current list selection, maps the item
 * rectangle to screen coordinates and passes it to OnSelect. OnSelect converts the rectangle to
 * client coordinates and raises the event. Closing the list releases the subclass and reports
 * index -1 with an empty rectangle.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace TelneRel.Controls
{
    /// <summary>
    /// Carries the hovered item index, its bounds in the combo box's client coordinates, and
    /// whether a scroll triggered the report.
    /// </summary>
    public class DropdownItemSelectedEventArgs : EventArgs
    {

        private int mIndex;
        private System.Drawing.Rectangle mPos;
        private bool mScroll;


        public int SelectedIndex
        {
            get { return mIndex; }
        }

        public System.Drawing.Rectangle Bounds
        {
            get { return mPos; }
        }

        public bool Scrolled
        {
            get { return mScroll; }
        }

        public DropdownItemSelectedEventArgs(int index, System.Drawing.Rectangle pos, bool scroll)
        {
            mIndex = index;
            mPos = pos;
            mScroll = scroll;
        }
    }
    public class KryptonHighlightComboBox : ComponentFactory.Krypton.Toolkit.KryptonComboBox
    {
        /// <summary>
        /// Sequential layout so it can be filled by the native call; cbSize must be set before
        /// sending.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        private struct COMBOBOXINFO
        {
            public Int32 cbSize;
            public RECT rcItem;
            public RECT rcButton;
            public Int32 buttonState;
            public IntPtr hwndCombo;
            public IntPtr hwndEdit;
            public IntPtr hwndList;
        }

        [StructLayout(LayoutKind.Sequential)]
        private struct RECT
        {
            public Int32 Left;
            public Int32 Top;
            public Int32 Right;
            public Int32 Bottom;
        }

        [DllImport("user32.dll", EntryPoint = "SendMessageW", CharSet = CharSet.Unicode)]
        private static extern IntPtr SendMessageCb(IntPtr hWnd, Int32 msg, IntPtr wp, out COMBOBOXINFO lp);
        [DllImport("user32.dll", EntryPoint = "SendMessageW", CharSet = CharSet.Unicode)]
        private static extern IntPtr SendMessageRc(IntPtr hWnd, Int32 msg, IntPtr wp, out RECT lp);
        [DllImport("user32.dll")]
        private static extern IntPtr SendMessage(IntPtr hWnd, Int32 msg, IntPtr wp, IntPtr lp);

        [DllImport("user32.dll")]
        private static extern int MapWindowPoints(IntPtr hWndFrom, IntPtr hWndTo, ref RECT lpPoints, int points);

        /// <summary>
        /// Exists only between OnDropDown and OnDropDownClosed.
        /// </summary>
        private DropdownWindow mDropdown;

        public event DropdownItemSelectedEventHandler DropdownItemSelected;

        /// <summary>
        /// Subclasses the drop-down list window and forwards hover and scroll changes to the owning
        /// combo box.
        /// </summary>
        private class DropdownWindow : NativeWindow
        {
            const int LB_GETCURSEL = 0x188;
            const int LB_GETITEMRECT = 0x198;
            const int WM_MOUSEMOVE = 0x200;
            const int WM_VSCROLL = 0x115;

            private KryptonHighlightComboBox mParent;
            /// <summary>
            /// Last index reported; -1 before any hover.
            /// </summary>
            private Int32 mItem;

            public DropdownWindow(KryptonHighlightComboBox parent)
            {
                mParent = parent;
                mItem = -1;
            }

            protected override void WndProc(ref Message m)
            {
                // The base handler runs first so the list updates its selection before it is
                // queried.
                base.WndProc(ref m);
                if (m.Msg == WM_MOUSEMOVE)
                {
                    Int32 i = (Int32)SendMessage(this.Handle, LB_GETCURSEL, IntPtr.Zero, IntPtr.Zero);
                    if (i != mItem)
                    {
                        mItem = i;
                        OnSelect(false);
                    }
                }

                // Reports the same index again with scroll set, because scrolling moves the item's
                // bounds without changing the index.
                if (m.Msg == WM_VSCROLL)
                {
                    this.OnSelect(true);
                }
            }

            private void OnSelect(Boolean scroll)
            {
                RECT rc;
                SendMessageRc(this.Handle, LB_GETITEMRECT, (IntPtr)mItem, out rc);
                // Converts the RECT's two corners from list-client coordinates to screen
                // coordinates (the zero handle is the desktop).
                MapWindowPoints(this.Handle, IntPtr.Zero, ref rc, 2);
                mParent.OnSelect(mItem, System.Drawing.Rectangle.FromLTRB(rc.Left, rc.Top, rc.Right, rc.Bottom), scroll);
            }
        }

        private Int32 lastDropItemIndex = -1;

        protected override void OnDropDown(EventArgs e)
        {
            base.OnDropDown(e);

            // Reset so the first hovered item is always reported.
            lastDropItemIndex = -1;

            COMBOBOXINFO COMBOINFO = new COMBOBOXINFO();
            COMBOINFO.cbSize = Marshal.SizeOf(COMBOINFO);

            SendMessageCb(ComboBox.Handle, 0x0164, IntPtr.Zero, out COMBOINFO);
            mDropdown = new DropdownWindow(this);
            mDropdown.AssignHandle(COMBOINFO.hwndList);
        }

        protected override void OnDropDownClosed(EventArgs e)
        {
            mDropdown.ReleaseHandle();
            mDropdown = null;
            base.OnDropDownClosed(e);
            // Passing scroll true bypasses the duplicate check, so listeners always receive the
            // closing -1.
            this.OnSelect(-1, System.Drawing.Rectangle.Empty, true);
        }

        /// <summary>
        /// Returns when there are no handlers, and drops non-scroll reports for the same index as
        /// the last one. Otherwise it records the index and converts the screen rectangle to client
        /// coordinates before raising the event.
        /// </summary>
        internal void OnSelect(Int32 item, System.Drawing.Rectangle pos, Boolean scroll)
        {
            if (DropdownItemSelected == null)
                return;

            if (!scroll && lastDropItemIndex == item)
                return;

            if (DropdownItemSelected == null)
                return;

            lastDropItemIndex = item;

            pos = this.RectangleToClient(pos);

            DropdownItemSelected(this, new DropdownItemSelectedEventArgs(item, pos, scroll));
        }
    }
}
