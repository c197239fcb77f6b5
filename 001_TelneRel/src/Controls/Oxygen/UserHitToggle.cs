using System.Windows.Forms;
using System.ComponentModel.Design;
using System.Design;
using System.Drawing.Drawing2D;

namespace TelneRel.Controls.Oxygen
{
}
