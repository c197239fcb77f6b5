using System.Windows.Forms;

namespace TelneRel.EasterEgg.Pacman
{
}
