using System.Windows.Forms.Design;

namespace TelneRel.Controls
{
    /// <summary>Design-time support of the AnalogMeter: the plain control designer.</summary>
    internal class AnalogMeterDesigner : ControlDesigner { }
}

namespace TelneRel.Controls.Oxygen
{
    /// <summary>Design-time support of the Oxygen controls named in their [Designer] attributes: the plain control designer.</summary>
    internal class VuMeterDesigner : ControlDesigner { }
    internal class ListBoxDesigner : ControlDesigner { }
    internal class ComboBoxDesigner : ControlDesigner { }
    internal class DigitalTimeClockDesigner : ControlDesigner { }
    internal class DigitalDateTimeClockDesigner : ControlDesigner { }
}
