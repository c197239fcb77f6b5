using System.Drawing.Drawing2D;

namespace TelneRel.Controls
{
}
