using System;
using System.Windows.Forms;

namespace TelneRel.Forms
{
    /// <summary>
    /// Form properties behaviors.
    /// </summary>
    public interface IFormProperty
    {
        /// <summary>
        /// Gets or sets 'parent'.
        /// </summary>
        /// <value>The 'parent'.</value>
        Control Parent { set; get; }

        /// <summary>
        /// Gets or sets 'TimerElapsed'.
        /// </summary>
        /// <value>The 'TimerElapsed'.</value>
        int TimerElapsed { set; get; }

        /// <summary>
        /// Occurs when the form is disposing.
        /// </summary>
        event EventHandler OnDisposing;
    }
}
