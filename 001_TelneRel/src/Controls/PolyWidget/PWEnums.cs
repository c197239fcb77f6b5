/*
 * Groups the enumerations the widget code shares: positions, button and color styles, movement
 * directions, palettes and corner flags. Only Corners is a flag set. Its values are distinct
 * powers of two, so corners combine with bitwise OR and are tested with AND, as the
 * rounded-rectangle builder does.
 */
using System;

namespace TelneRel.Controls.PolyWidget
{
    public class PWEnums
    {
        #region Enums
        public enum VerticalPosition
        {
            Up,
            Center,
            Down
        }
        public enum HorizontalPosition
        {
            Left,
            Center,
            Right
        }
        public enum ButtonColorStyleType
        {
            Default,
            Pastel
        }
        public enum ButtonStyleType
        {
            Button,
            Led,
            
        }
        [Flags]
        public enum Corners
        {
            None = 0,
            TopLeft = 1,
            BottomLeft = 2,
            TopRight = 4,
            BottomRight = 8
        }
        public enum MovementDirection
        {
            Any,
            Horizontal,
            Vertical
        }
        public enum Palettes
        {
            Standard,
            Red,            
            Green,
            Blue,
            Yellow,
            Violet
        }
        #endregion
        public PWEnums()
        {
        }
    }
}
