/*
 * Plain data holder for one button: its shown text, any object the caller attaches, and a style of
 * either Button or Led.
 */
namespace TelneRel.Controls.PolyWidget
{
    public class ButtonProperties
    {
        #region Properties

            public string Text
            {
                get;
                set;
            }
            public object Tag
            {
                get;
                set;
            }
            public PWEnums.ButtonStyleType ButtonStyle
            { get; set; }
        #endregion
    }
}
