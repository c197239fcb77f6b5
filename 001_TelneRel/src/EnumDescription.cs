using System;
using System.ComponentModel;
using System.Reflection;
using ComponentFactory.Krypton.Toolkit;

namespace TelneRel
{
    /// <summary>
    /// Enum values shown by their [Description] text (their name when they have none), and back.
    /// </summary>
    public static class EnumDescription
    {
        public static string GetDescription(this Enum value)
        {
            if (value == null) return string.Empty;
            FieldInfo field = value.GetType().GetField(value.ToString());
            if (field == null) return value.ToString();
            DescriptionAttribute attr = (DescriptionAttribute)Attribute.GetCustomAttribute(field, typeof(DescriptionAttribute));
            return attr == null ? value.ToString() : attr.Description;
        }

        /// <summary>
        /// The value of the enum whose description (or name) is sDescription, compared without
        /// case; the enum's zero value when none matches.
        /// </summary>
        public static object GetValue(Type enumType, string sDescription)
        {
            string wanted = (sDescription ?? string.Empty).Trim();
            foreach (FieldInfo field in enumType.GetFields(BindingFlags.Public | BindingFlags.Static))
            {
                object value = field.GetValue(null);
                if (string.Equals(GetDescription((Enum)value), wanted, StringComparison.OrdinalIgnoreCase)
                    || string.Equals(field.Name, wanted, StringComparison.OrdinalIgnoreCase))
                    return value;
            }
            return Enum.ToObject(enumType, 0);
        }

        /// <summary>Fills the combo with the descriptions of the enum's values, emptying it first when bClear is set.</summary>
        public static void FillEnumCombo(ref KryptonComboBox combo, Type enumType, bool bClear)
        {
            if (bClear) combo.Items.Clear();
            foreach (Enum value in Enum.GetValues(enumType))
                combo.Items.Add(GetDescription(value));
        }

        /// <summary>Fills the list with the descriptions of the enum's values, emptying it first when bClear is set.</summary>
        public static void FillEnumCombo(ref KryptonCheckedListBox list, Type enumType, bool bClear)
        {
            if (bClear) list.Items.Clear();
            foreach (Enum value in Enum.GetValues(enumType))
                list.Items.Add(GetDescription(value));
        }
    }
}
