namespace TelneRel.Cassini.CommandLine
{
    using System;

    /// <summary>
    /// Flags to define allowed properties of an argument
    /// 
    /// For example, a command line spec might define a required argument allowing one occurence only:
    /// 
    /// var spec = new ArgumentSpec(ArgumentType.Required|ArgumentType.AtMostOnce, ...)
    /// 
    /// </summary>
    [Flags]
    public enum ArgumentType
    {
        /// <summary>
        /// The argument is required to appear on the command line, if not an error will be recorded
        /// </summary>
        Required = 1,

        /// <summary>
        /// Each value of the argument must be unique
        /// </summary>
        Unique = 0x2,

        /// <summary>
        /// Argument may appear multiple times
        /// </summary>
        Multiple = 0x4,

        /// <summary>
        /// Argument may appear zero or one times
        /// </summary>
        AtMostOnce = 0,

        /// <summary>
        /// Argument may appear multiple times
        /// </summary>
        LastOccurenceWins = 0x4,

        /// <summary>
        /// Multiple instances of the same key
        /// </summary>
        MultipleUnique = 0x6,
    }
}
