using System.Windows.Forms;
namespace TelneRel.EasterEgg.DowntownRun
{
}
