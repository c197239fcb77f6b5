namespace TelneRel.EasterEgg.CommandPrompt
{
    /// <summary>
    /// Raises if new event had been raised or has been destroyed.
    /// </summary>
    /// <param name="sender">Raising EasterEgg.</param>
    /// <param name="args">Console arguments.</param>
    internal delegate void ConsoleEventHanlder(object sender, ConsoleEventArgs args);

    /// <summary>
    /// Raises on an event of a process.
    /// </summary>
    /// <param name="sender">Raising object.</param>
    /// <param name="args">Process arguments.</param>
    internal delegate void ProcessEventHanlder(object sender, ProcessEventArgs args);
}
