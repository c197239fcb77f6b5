/*
 * A WebBrowser that leaves script error reporting on, hides its scroll bars and installs its own
 * site object. The site answers OLE command-target calls itself. In both QueryStatus and Exec,
 * command ID 40 returns S_OK, and every other command returns OLECMDERR_E_UNKNOWNGROUP.
 */
using System;
using System.Windows.Forms;

namespace TelneRel.Controls
{
    public class WebBrowserEx : WebBrowser
    {
        public WebBrowserEx()
        {
            ScriptErrorsSuppressed = false;
            ScrollBarsEnabled = false;
            
        }
        /// <summary>
        /// The framework calls this when it creates the control's site, which is how
        /// WebBrowserSiteEx comes into use.
        /// </summary>
        protected override WebBrowserSiteBase CreateWebBrowserSiteBase()
        {
            return new WebBrowserSiteEx(this);
        }
        protected class WebBrowserSiteEx : WebBrowserSite, NativeMethods.IOleCommandTarget
        {
            private const int S_OK = 0;
            /// <summary>
            /// This HRESULT is above int.MaxValue as an unsigned number, so unchecked reinterprets
            /// its bits as a negative int.
            /// </summary>
            private const int OLECMDERR_E_UNKNOWNGROUP = unchecked((int)0x80040104);

            public WebBrowserSiteEx(WebBrowserEx webBrowser) : base(webBrowser) { }

            public int QueryStatus(ref Guid pguidCmdGroup, int cCmds, NativeMethods.OLECMD prgCmds, IntPtr pCmdText)
            {
                if (40 == prgCmds.cmdID)
                {
                    return S_OK;
                }

                return OLECMDERR_E_UNKNOWNGROUP;
            }

            public int Exec(ref Guid pguidCmdGroup, int nCmdID, int nCmdexecopt, object[] pvaIn, int pvaOut)
            {
                if (40 == nCmdID)
                {
                    return S_OK;
                }

                return OLECMDERR_E_UNKNOWNGROUP;
            }
        }
    }
}
