using System;
using System.Drawing;
using System.Windows.Forms;
using ComponentFactory.Krypton.Toolkit;
using TelneRel.Controls;
using TelneRel.Forms;
using TelneRel.Forms.Controls.Slider;
using Xunit;

namespace BackEnd.Tests.TelneRel
{
    /// <summary>Each combo editor opens its pop-up through FormPropertySingleton and reads back what is set there.</summary>
    public class PropertyPopupTests
    {
        private static T Open<T>(TextBoxBase combo) where T : FormProperty
        {
            ((KryptonTextBox)combo).ButtonSpecs[0].PerformClick();
            T popup = FormPropertySingleton.Instance as T;
            Assert.NotNull(popup);
            return popup;
        }

        private static T Find<T>(Control parent, Func<T, bool> match = null) where T : Control
        {
            foreach (Control child in parent.Controls)
            {
                T found = child as T;
                if (found == null || (match != null && !match(found))) found = Find(child, match);
                if (found != null) return found;
            }
            return null;
        }

        [Fact]
        public void EachComboGetsTheValueItsPopupSet()
        {
            try
            {
                ComboAngle angle = new ComboAngle();
                Open<FormAngle>(angle).Angle = 120;
                Assert.Equal(120, angle.Angle);

                ComboShadow shadow = new ComboShadow();
                FormShadow shadowPopup = Open<FormShadow>(shadow);
                Find<Slider>(shadowPopup).Value = 20;
                Find<KryptonAnglePanel>(shadowPopup).Angle = 90;
                Assert.Equal(0, shadow.Offset.X, 0);
                Assert.Equal(20, Math.Abs(shadow.Offset.Y), 0);

                ComboNumericSlider numeric = new ComboNumericSlider();
                Open<FormSlider>(numeric).Value = 7;
                Assert.Equal(7, numeric.Value);

                ComboContentAlignments alignment = new ComboContentAlignments();
                FormContentAlignments alignmentPopup = Open<FormContentAlignments>(alignment);
                Find<KryptonCheckButton>(alignmentPopup, b => Equals(b.Tag, ContentAlignments.TopLeft)).PerformClick();
                Assert.Equal(ContentAlignments.TopLeft, alignment.Alignment);
                Assert.False(FormPropertySingleton.IsInitialized && FormPropertySingleton.Instance.Visible);
            }
            finally
            {
                FormPropertySingleton.Dispose();
            }
        }
    }
}
