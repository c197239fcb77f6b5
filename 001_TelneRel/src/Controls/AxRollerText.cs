namespace TelneRel.Controls
{
}
