using System.Windows.Forms;

namespace TelneRel.EasterEgg.CommandPrompt
{
}
