/*
 * Loads a sectioned text file of translations and looks up a message's translation for the current
 * language. LoadMsgFile must run first: it rebuilds the shared allMessages list, one entry per
 * "[key]" section, filling each entry's Values from lines such as "FR=..." through
 * GetLanguageValue. MsgT then finds the section whose key matches the message, picks a value by
 * SelectedLanguage (or OSLanguage when that is negative), and falls back to the message text
 * itself whenever no translation is found.
 */
using TelneRel.Extensions;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Windows.Forms;

namespace DJProLibrary
{
    public class Messages : IDisposable
    {
        /// <summary>
        /// Null until LoadMsgFile runs; while it is null or empty, MsgT returns every message
        /// unchanged.
        /// </summary>
        List<MessageStruc> allMessages;

        public Languages SelectedLanguage { get; set; }
        public Languages OSLanguage { get; internal set; }

        /// <summary>
        /// Each code's position must match the numeric value of the same Languages member, since
        /// GetLanguageValue indexes this array with the cast enum.
        /// </summary>
        public string[] LanguagesID = new string[] { "IT", "UK", "FR", "ES", "PT", "PL", "AR", "MK", "CN", "TH", "DE", "KH"};
        string msgFile = "";

        #region Constructors, Destructors, and Dispose

        public Messages() { }

        #endregion

        #region Public functions

        public string MsgT(string message)
        {
            return MsgT(message, false, "");
        }

        public string MsgT(string message, bool UcaseFirstChar)
        {
            return MsgT(message, UcaseFirstChar, "");
        }

        /// <summary>
        /// Keys match after trimming and lowercasing both sides, and Find returns the first
        /// matching section, so a repeated key uses its earliest section.
        /// </summary>
        public string MsgT(string message, bool UcaseFirstChar, string removeText)
        {
            if (string.IsNullOrEmpty(message))
                return "";
            else if (allMessages == null || allMessages.Count == 0)
                return message;

            string s = "";
            MessageStruc ms = null;
            ms = allMessages.Find(m => { if (!string.IsNullOrEmpty(m.Key)) return m.Key.Trim().ToLower() == message.Trim().ToLower(); else return false; });

            if (ms != null)
            {
                int iLang = (int)SelectedLanguage;

                // A negative SelectedLanguage means no explicit choice, so the OS language is used
                // instead.
                if (iLang < 0)
                    iLang = (int)OSLanguage;

                s = ms.Values[iLang];

                if (!string.IsNullOrEmpty(s))
                    s = s.Trim();
            }
            else
            {
                Debug.WriteLine("Missing message: " + message);
            }

            // A missing key or an empty or whitespace-only value both fall back to the original
            // message text.
            if (string.IsNullOrEmpty(s))
                s = message;

            if (UcaseFirstChar)
                s = s.UppercaseFirst();

            if (!string.IsNullOrEmpty(removeText))
                s = s.Replace(removeText, "", StringComparison.OrdinalIgnoreCase).Trim();

            return s;
        }

        public void LoadMsgFile(string file)
        {
            msgFile = file;
            // The list is reset before the existence check, so a missing or unreadable file leaves
            // translation off rather than keeping old messages.
            allMessages = new List<MessageStruc>();

            if (!System.IO.File.Exists(file))
                return;

            System.IO.FileInfo fi = new System.IO.FileInfo(msgFile);
            string s = "";
            
            try
            {
                s = System.IO.File.ReadAllText(fi.FullName);
            }
            catch (Exception ex)
            {
                Debug.WriteLine("LoadMsgFile error: " + ex.Message);
                return;
            }

            if (string.IsNullOrEmpty(s)) return;

            // Lines are split on Environment.NewLine only.
            string[] lines = s.Split(new string[] { Environment.NewLine }, StringSplitOptions.None);
            MessageStruc ms = new MessageStruc();

            for (int i = 0; i < lines.Length; i++)
            {
                if (lines[i].StartsWith("["))
                {
                    // Flushes the section built so far before starting the next; lines before the
                    // first header fill a keyless entry that AddSectionKey drops.
                    AddSectionKey(ms);
                    ms = new MessageStruc();
                    ms.Key = GetSubstringByString("[", "]", lines[i]);
                    continue;
                }
                else
                {
                    if (GetLanguageValue(lines[i], Languages.IT, ref ms)) continue;
                    if (GetLanguageValue(lines[i], Languages.UK, ref ms)) continue;
                    if (GetLanguageValue(lines[i], Languages.FR, ref ms)) continue;
                    if (GetLanguageValue(lines[i], Languages.ES, ref ms)) continue;
                    if (GetLanguageValue(lines[i], Languages.PT, ref ms)) continue;
                    if (GetLanguageValue(lines[i], Languages.PL, ref ms)) continue;
                    if (GetLanguageValue(lines[i], Languages.AR, ref ms)) continue;
                    if (GetLanguageValue(lines[i], Languages.MK, ref ms)) continue;
                    if (GetLanguageValue(lines[i], Languages.CN, ref ms)) continue;
                    if (GetLanguageValue(lines[i], Languages.TH, ref ms)) continue;
                    if (GetLanguageValue(lines[i], Languages.DE, ref ms)) continue;
                    if (GetLanguageValue(lines[i], Languages.KH, ref ms)) continue;
                }
            }

            // The final section has no following header, so it is flushed here.
            AddSectionKey(ms);
        }

        private void AddSectionKey(MessageStruc ms)
        {
            if (!string.IsNullOrEmpty(ms.Key))
                allMessages.Add(ms);
        }

        /// <summary>
        /// Takes the text between the first a and the last b, and returns "" when b does not follow
        /// a; for "[Save]" first is 0 and borg is 5, giving Substring(1, 4) = "Save".
        /// </summary>
        string GetSubstringByString(string a, string b, string s)
        {
            int first = s.IndexOf(a);
            int borg = s.LastIndexOf(b);
            string text = "";
            if (first >= 0 && borg > first)
                text = s.Substring(first + 1, (borg - first) - 1);
            return text;
        }

        private bool GetLanguageValue(string text, Languages language, ref MessageStruc ms)
        {
            if (text.StartsWith(LanguagesID[(int)language] + "="))
            {
                // Splits at the first '=' only, so "UK=a=b" stores "a=b"; a repeated code within a
                // section overwrites the earlier value.
                ms.Values[(int)language] = (text.Split(new char[] { '=' }, 2)[1]);
                return true;
            }

            return false;
        }

        #endregion

        #region IDisposable Support
        private bool disposedValue = false; // To detect redundant calls
        /// <summary>
        /// Calls DisposeObjects only once, and only when disposing is true.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (!disposedValue)
            {
                if (disposing)
                {
                    // Dispose managed state (managed objects).
                    DisposeObjects();
                }
            }

            disposedValue = true;
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        public void DisposeObjects()
        {
        }
        #endregion

    }
}
