/*
 * Two choices for a follow-up step: do nothing, or reopen cards.
 */
namespace DJProLibrary.Enumerations;

public enum ACEAction
{
	DoNothing,
	ReopenCards
}
