namespace TelneRel.Cassini
{
    /// <summary>The window a presenter shows the server in.</summary>
    public interface IView
    {
    }

    /// <summary>The arguments the server was started with.</summary>
    public class CommandLineArguments
    {
    }
}
