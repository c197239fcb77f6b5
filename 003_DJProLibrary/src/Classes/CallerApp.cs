namespace DJProLibrary.Classes
{
    /// <summary>
    /// The program that uses the library, as the configuration is told by SetCallerApp.
    /// STM is 1 for the lite edition.
    /// </summary>
    public class CallerApp
    {
        public int STM { get; set; }
    }
}
