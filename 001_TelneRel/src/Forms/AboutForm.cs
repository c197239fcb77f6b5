/*
 * Backs the about dialog. The constructor lays out the controls, registers the fixed texts with
 * the translator, colours the email link and hooks the show, close and key events. Clicks on the
 * email, a legal-notes link or the licence button pass a target to Process.Start and ignore any
 * failure. Easter eggs come from a shared singleton: on Shown, or when a key press makes a
 * different egg current, that egg initializes against this form and its refresh requests are
 * subscribed. Closing the form removes that subscription.
 */
using System;
using System.Windows.Forms;

using TelneRel.EasterEgg;
using TelneRel.Properties;

namespace TelneRel.Forms
{
    public partial class AboutForm : ComponentFactory.Krypton.Toolkit.KryptonForm
    {
        #region Variable

        #endregion

        #region Function

        public AboutForm()
        {
            // InitializeComponent must run first so that the controls used by the translation
            // lambdas and link colours exist.
            InitializeComponent();

            InitializeLanguage();

            lblEmail.OverrideFocus.ShortText.Color1 = System.Drawing.Color.Yellow;
            lblEmail.OverrideNotVisited.ShortText.Color1 = System.Drawing.Color.Yellow;
            lblEmail.OverridePressed.ShortText.Color1 = System.Drawing.Color.Yellow;
            // Visited links use a darker yellow so they stand apart from the other three link
            // states.
            lblEmail.OverrideVisited.ShortText.Color1 = System.Drawing.Color.FromArgb(192, 192, 0);

            Shown += new EventHandler(AboutForm_Shown);
            FormClosed += new FormClosedEventHandler(AboutForm_FormClosed);
            // KeyPreview lets the form see key presses before the focused control does, so egg
            // codes work wherever focus sits.
            KeyPreview = true;
            KeyDown += new KeyEventHandler(AboutForm_KeyDown);
        }

        private void InitializeLanguage()
        {
            // Each call pairs a source string with a lambda, which stores the Translator's
            // rendering of the string it receives in that control's text.
            Translator.Instance.Push<System.String>(x => lblEmailLabel.Values.Text = Translator.Instance.T(x), "Email:");

            Translator.Instance.Push<System.String>(x => lblVersion.Values.Text = Translator.Instance.T(x), "Release {0}");

            Translator.Instance.Push<System.String>(x => cmdLicenseAgreement.Values.Text = Translator.Instance.T(x), "License Agreement");

            Translator.Instance.Push<System.String>(x => lblApplicationTitle.Values.Text = Translator.Instance.T(x), "Application Title");

            Translator.Instance.Push<System.String>(x => this.Text = Translator.Instance.T(x), "About");
        }

        private void lblEmail_LinkClicked(object sender, EventArgs e)
        {
            // The empty catch keeps the dialog open when no mailto handler exists or the start
            // fails.
            try { System.Diagnostics.Process.Start("mailto:" + lblEmail.Text); }
            catch { }
        }

        private void txtLegalNotes_LinkClicked(object sender, LinkClickedEventArgs e)
        {
            try { System.Diagnostics.Process.Start(e.LinkText); }
            catch { }
        }

        private void cmdLicenseAgreement_Click(object sender, EventArgs e)
        {
            try { System.Diagnostics.Process.Start("http://www.northwind-broadcast.example/public/eula/eula_eng.pdf"); }
            catch { }
        }

        #region EasterEgg

        private void AboutForm_Shown(object sender, EventArgs e)
        {
            InitEasterEgg();
        }

        private void AboutForm_KeyDown(object sender, KeyEventArgs e)
        {
            // Ctrl+Alt and an egg's three-digit code start that egg in this box.
            IEasterEgg before = EasterEggSingleton.Instance.CurrentEgg;
            EasterEggSingleton.Instance.KeyDown(e);
            // Only a switch to a new, non-null egg triggers initialization, so keys that leave the
            // egg unchanged do nothing more.
            if (EasterEggSingleton.Instance.CurrentEgg != null && EasterEggSingleton.Instance.CurrentEgg != before)
                InitEasterEgg();
        }

        private void InitEasterEgg()
        {
            // Returns without subscribing when the singleton is not ready, when there is no
            // current egg, or when the egg rejects this form.
            if (!EasterEggSingleton.IsInitialize)
                return;

            if (EasterEggSingleton.Instance.CurrentEgg == null)
                return;

            if (!EasterEggSingleton.Instance.CurrentEgg.Initialize(this))
                return;

            // Removing before adding keeps a single subscription, because this runs on Shown and
            // again after key presses. Delegates over the same method and target compare equal, so
            // the removal matches.
            EasterEggSingleton.Instance.CurrentEgg.OnRefreshRequest -= new RefreshRequest(EasterEggOnRefreshRequest);
            EasterEggSingleton.Instance.CurrentEgg.OnRefreshRequest += new RefreshRequest(EasterEggOnRefreshRequest);
        }

        private void DeInitEasterEgg()
        {
            if (!EasterEggSingleton.IsInitialize)
                return;

            if (EasterEggSingleton.Instance.CurrentEgg == null)
                return;

            // Detaching on close stops later refresh requests from reaching this closed form.
            EasterEggSingleton.Instance.CurrentEgg.OnRefreshRequest -= new RefreshRequest(EasterEggOnRefreshRequest);
        }

        private void AboutForm_FormClosed(object sender, FormClosedEventArgs e)
        {
            DeInitEasterEgg();
        }

        private delegate void OnRefreshRequestCallback(IEasterEgg egg, Action action);

        private void EasterEggOnRefreshRequest(IEasterEgg egg, Action action)
        {
            // Refresh requests may arrive off the UI thread. Invoke re-enters this method on the
            // UI thread and waits for it, and failures such as a form without a handle are
            // swallowed.
            if (this.InvokeRequired)
            {
                try { Invoke(new OnRefreshRequestCallback(EasterEggOnRefreshRequest), egg, action); }
                catch { }
            }
            else
            {
                if (egg == null)
                    return;

                try 
                {
                    // A null action still repaints, so an egg can ask for a redraw alone.
                    if (action != null)
                        action();

                    this.Invalidate();
                }
                catch { }
            }
        }
        #endregion

        #endregion
    }
}
