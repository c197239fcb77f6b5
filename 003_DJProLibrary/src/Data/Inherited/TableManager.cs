namespace DJProLibrary.Data.Inherited
{
    /// <summary>A manager of one of the radio's tables, as a program that uses Common keeps it.</summary>
    public class TableManager
    {
    }
}
