/*
 * Defines a Krypton button that can carry a ButtonNode, supplied through the constructor or read
 * and replaced through MiNode.
 */
using System.Windows.Forms;
using ComponentFactory.Krypton.Toolkit;

namespace TelneRel.Controls
{
	public class BaseButton: KryptonButton
    {
        ButtonNode _node; 
        
		public BaseButton():base() 
        {
        }

		public BaseButton(ButtonNode btnNode)
		{
            _node = btnNode;
		}

        public ButtonNode MiNode { get { return _node; } set { _node = value; } }
    }
}
