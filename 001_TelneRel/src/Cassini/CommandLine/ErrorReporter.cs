namespace TelneRel.Cassini.CommandLine
{
    /// <summary>
    /// This delegate is called whenever a reportable error situation is encountered during parsing.
    /// </summary>
    public delegate void ErrorReporter(string message);
}
