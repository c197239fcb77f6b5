using System.Windows.Forms;

namespace TelneRel.Controls
{
}
