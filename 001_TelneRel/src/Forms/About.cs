/*
 * Fills a new AboutForm from the caller's strings, the entry assembly's build-date and
 * first-release attributes and an optional icon, then shows it modally and disposes it once
 * closed. The label texts serve as format templates whose placeholders are filled once per call.
 */
using System;
using System.Drawing;
using System.Reflection;

using TelneRel.Forms;


namespace TelneRel.Forms
{
    public class About
    {
        public static void Show(string Title, string ProcuctName, string FirstYearRelease, string Release, string AdditionalLegalNotes, Image AssemblyIcon)
        {
            using (AboutForm about = new AboutForm())
            {
                DateTime builddt = AssemblyDateTimeAttribute.GetAssemblyBuildDate(System.Reflection.Assembly.GetEntryAssembly());

                FirstYearRelease = AssemblyFirstReleaseDateAttribute.GetAssemblyFirstReleaseDate(Assembly.GetEntryAssembly());

                about.Text = Title;
                about.lblApplicationTitle.Text = ProcuctName;
                about.lblCopyright.Text = string.Format(about.lblCopyright.Text, FirstYearRelease);
                about.lblVersion.Text = string.Format(about.lblVersion.Text, Release);
                // Placeholders 0, 1 and 2 take the current year, the product name and the first
                // release. AdditionalLegalNotes is appended without formatting, so braces in it
                // need no escaping.
                about.txtLegalNotes.Text = string.Format(about.txtLegalNotes.Text, DateTime.Now.Year, ProcuctName, FirstYearRelease);
                about.txtLegalNotes.Text += AdditionalLegalNotes;

                about.lblDate.Text = builddt.ToString();

                if (AssemblyIcon == null)
                {
                    about.pctIcon.Visible = false;
                }
                else
                    about.pctIcon.Image = AssemblyIcon;

                about.ShowDialog();
            }
        }
    }
}
