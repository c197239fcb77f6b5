/*
 * Converts text to Morse code and applies that conversion to the text of certain WinForms and
 * Krypton controls. The string overload maps each character through a lookup table of lowercase
 * letters and digits. The control overload chooses a control's text properties by its exact type
 * and rewrites them with the string overload.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Windows.Forms;
using ComponentFactory.Krypton.Toolkit;
using TelneRel.Forms;

namespace TelneRel.EasterEgg.MorseCode
{
    internal static class Helpers
    {
        private static char dot = '.';
        private static char dash = '−'; //IS NOT A STANDARD DASH -> see http://en.wikipedia.org/wiki/Dash

        /// <summary>
        /// Keys are only 'a' to 'z' and '0' to '9'; neither the dot nor the dash character is a
        /// key, so text that is already translated passes through Translate unchanged.
        /// </summary>
        private static Dictionary<char, String> Translator = new Dictionary<char, string>() {
            { 'a', String.Concat(dot, dash) },
            { 'b', String.Concat(dash, dot, dot, dot) },
            { 'c', String.Concat(dash, dot, dash, dot) },
            { 'd', String.Concat(dash, dot, dot) },
            { 'e', dot.ToString() },
            { 'f', String.Concat(dot, dot, dash, dot) },
            { 'g', String.Concat(dash, dash, dot) },
            { 'h', String.Concat(dot, dot, dot, dot) },
            { 'i', String.Concat(dot, dot) },
            { 'j', String.Concat(dot, dash, dash, dash) },
            { 'k', String.Concat(dash, dot, dash) },
            { 'l', String.Concat(dot, dash, dot, dot) },
            { 'm', String.Concat(dash, dash) },
            { 'n', String.Concat(dash, dot) },
            { 'o', String.Concat(dash, dash, dash) },
            { 'p', String.Concat(dot, dash, dash, dot) },
            { 'q', String.Concat(dash, dash, dot, dash) },
            { 'r', String.Concat(dot, dash, dot) },
            { 's', String.Concat(dot, dot, dot) },
            { 't', dash.ToString() },
            { 'u', String.Concat(dot, dot, dash) },
            { 'v', String.Concat(dot, dot, dot, dash) },
            { 'w', String.Concat(dot, dash, dash) },
            { 'x', String.Concat(dash, dot, dot, dash) },
            { 'y', String.Concat(dash, dot, dash, dash) },
            { 'z', String.Concat(dash, dash, dot, dot) },
            { '0', String.Concat(dash, dash, dash, dash, dash) },
            { '1', String.Concat(dot, dash, dash, dash, dash) },
            { '2', String.Concat(dot, dot, dash, dash, dash) },
            { '3', String.Concat(dot, dot, dot, dash, dash) },
            { '4', String.Concat(dot, dot, dot, dot, dash) },
            { '5', String.Concat(dot, dot, dot, dot, dot) },
            { '6', String.Concat(dash, dot, dot, dot, dot) },
            { '7', String.Concat(dash, dash, dot, dot, dot) },
            { '8', String.Concat(dash, dash, dash, dot, dot) },
            { '9', String.Concat(dash, dash, dash, dash, dot) }
        };

        /// <summary>
        /// Codes are appended with no separator between letters and a space stays a single space,
        /// so "Hi 2" becomes "...." + ".." + " " + "..−−−", that is "...... ..−−−", which cannot be
        /// split back into letters unambiguously. Null or empty input returns an empty string.
        /// </summary>
        public static string Translate(String input)
        {
            StringBuilder output = new StringBuilder();
            
            String word = input;
            if (String.IsNullOrEmpty(word)) return output.ToString();
            // ToLower uses the current culture, so under a Turkish culture 'I' becomes a dotless
            // i, which has no table entry and is copied as is.
            word = word.ToLower();
            foreach (char c in word)
            {
                if (c == ' ')
                {
                    output.Append(" ");
                }
                else if (Translator.ContainsKey(c))
                {
                    output.Append(Translator[c]);
                }
                else
                {
                    // Punctuation and any other character without a table entry is copied
                    // unchanged.
                    output.Append(c);
                }
            }

            return output.ToString();
        }

        /// <summary>
        /// Matches on the exact type, so a subclass of any of these types is left alone, as are all
        /// other controls, and child controls are not visited. The ref parameter is never
        /// reassigned; setting the locals to null only drops the local reference.
        /// </summary>
        public static void Translate(ref Control c)
        {
            if (c == null) return;
            if (c.GetType().Equals(typeof(AboutForm)))
            {
                AboutForm a = c as AboutForm;
                a.Text = Translate(a.Text);
                // AboutForm is the one type with a second text property, and TextExtra is
                // translated as well.
                a.TextExtra = Translate(a.TextExtra);
                a = null;
            }
            else if (c.GetType().Equals(typeof(KryptonLabel)))
            {
                KryptonLabel a = c as KryptonLabel;
                a.Text = Translate(a.Text);
                a = null;
            }
            else if (c.GetType().Equals(typeof(KryptonLinkLabel)))
            {
                KryptonLinkLabel a = c as KryptonLinkLabel;
                a.Text = Translate(a.Text);
                a = null;
            }
            else if (c.GetType().Equals(typeof(KryptonButton)))
            {
                KryptonButton a = c as KryptonButton;
                a.Text = Translate(a.Text);
                a = null;
            }
            else if (c.GetType().Equals(typeof(KryptonRichTextBox)))
            {
                KryptonRichTextBox a = c as KryptonRichTextBox;
                a.Text = Translate(a.Text);
                a = null;
            }
        }
    }
}
