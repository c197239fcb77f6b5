using System.Windows.Forms;
using System.ComponentModel.Design;
using System.Design;


namespace TelneRel.Controls
{
}
