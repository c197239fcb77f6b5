namespace TelneRel.Cassini.CommandLine
{
}
