namespace TelneRel.Controls
{
    /// <summary>The node a BaseButton carries for the program that placed it.</summary>
    public class ButtonNode
    {
    }
}
