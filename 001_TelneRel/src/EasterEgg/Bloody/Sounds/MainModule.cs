namespace TelneRel.EasterEgg.Bloody.Sounds
{
}
