using System;

namespace TelneRel.Controls
{
    /// <summary>
    /// Delegate for Dropdown Item Selected Event
    /// </summary>
    public delegate void DropdownItemSelectedEventHandler(object sender, DropdownItemSelectedEventArgs e);
}
