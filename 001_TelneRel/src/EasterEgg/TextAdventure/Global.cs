/*
 * Vocabulary of the text adventure: player actions as bit flags and movement directions, each
 * member tagged with one or more MultiDescription words. Actions use distinct single-bit values,
 * so several can combine into one value; for example, LookAt plus Take gives 6. Directions are
 * plain sequential values with Undefined at 0.
 */
namespace TelneRel.EasterEgg.TextAdventure
{
    using System;

    /// <summary>
    /// Actions which can be perform by the player.
    /// </summary>
    /// <remarks>Embedd new actions here.</remarks>
    [Flags]
    internal enum EnumAction
    {
        /// <summary>
        /// None is 0, the value of an action with no bits set; a flag test against None is always
        /// true.
        /// </summary>
        None=0,
        [MultiDescription("see")]
        See = 1,
        [MultiDescription("look at")]
        LookAt = 2,
        [MultiDescription("take")]
        Take = 4,
        [MultiDescription("use")]
        Use = 8, 
        /// <summary>
        /// Offense takes bit 4096 and carries many words, all of which map to this one member.
        /// </summary>
        [MultiDescription("asshole")]
        [MultiDescription("faggy")]
        [MultiDescription("shit")]
        [MultiDescription("piss")]
        [MultiDescription("fuck")]
        [MultiDescription("cunt")]
        [MultiDescription("cocksucker")]
        [MultiDescription("motherfucker")]
        [MultiDescription("tit")]
        [MultiDescription("fart")]
        [MultiDescription("turd")]
        [MultiDescription("twat")]
        [MultiDescription("wank")]
        [MultiDescription("boobs")]
        Offense = 4096,
        /// <summary>
        /// Inventory, Help and Quit each carry a full word and a one-letter short form.
        /// </summary>
        [MultiDescription("inventory")]
        [MultiDescription("i")] 
        Inventory = 8192,
        [MultiDescription("help")]
        [MultiDescription("h")]
        Help = 16384,
        [MultiDescription("quit")]
        [MultiDescription("q")]
        Quit = 32768
    }

    /// <summary>
    /// Possible directions to move in.
    /// </summary>
    /// <remarks>Embedd new Directions here</remarks>
    internal enum EnumDirection
    {
        /// <summary>
        /// Undefined is 0, the default of an uninitialized direction; North follows as 1 and each
        /// later member adds one, so Out is 12.
        /// </summary>
        [MultiDescription("Null")]
        Undefined = 0,
        [MultiDescription("N")]
        [MultiDescription("North")]
        North,
        [MultiDescription("S")]
        [MultiDescription("South")]
        South,
        [MultiDescription("E")]
        [MultiDescription("East")]
        East,
        [MultiDescription("W")]
        [MultiDescription("West")]
        West,
        [MultiDescription("U")]
        [MultiDescription("Up")]
        Up,
        [MultiDescription("D")]
        [MultiDescription("Down")]
        Down,
        [MultiDescription("NE")]
        [MultiDescription("NorthEast")]
        NorthEast,
        [MultiDescription("NW")]
        [MultiDescription("NorthWest")]
        NorthWest,
        [MultiDescription("SE")]
        [MultiDescription("SouthEast")]
        SouthEast,
        [MultiDescription("SW")]
        [MultiDescription("SouthWest")]
        SouthWest,
        [MultiDescription("I")]
        [MultiDescription("In")]
        In,
        [MultiDescription("O")]
        [MultiDescription("Out")]
        Out,
    }
}
