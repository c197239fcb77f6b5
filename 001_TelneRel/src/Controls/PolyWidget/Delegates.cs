/*
 * Declares the callback signatures for widget events. Button handlers receive the row position
 * (Up, Center or Down) and the button index. The expander handler receives only the position.
 */
using System;
using System.Windows.Forms;

namespace TelneRel.Controls.PolyWidget
{
    public class Delegates
    {
        #region Handlers
        public delegate void OnButtonClickHandler(object sender, EventArgs e, PWEnums.VerticalPosition position, int index);
        /// <summary>
        /// Mouse-down alone gets MouseEventArgs, so its handler can read which mouse button was
        /// pressed and where.
        /// </summary>
        public delegate void OnButtonMouseDownHandler(object sender, MouseEventArgs e, PWEnums.VerticalPosition position, int index);
        public delegate void OnButtonMouseEnterHandler(object sender, EventArgs e, PWEnums.VerticalPosition position, int index);
        public delegate void OnButtonMouseLeaveHandler(object sender, EventArgs e, PWEnums.VerticalPosition position, int index);
        public delegate void OnExpanderClickHandler(object sender, EventArgs e, PWEnums.VerticalPosition position);
        #endregion
    }
}
