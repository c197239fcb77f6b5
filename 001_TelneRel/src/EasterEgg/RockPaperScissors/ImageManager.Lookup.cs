/*
 * Turns a hand key into a base64 string from the images table, built lazily on first use, and
 * decodes such a string into a Bitmap.
 */
using System;
using System.Collections.Generic;
using System.Drawing;

namespace TelneRel.EasterEgg.RockPaperScissors
{
    internal static partial class ImageManager
    {
        #region Static Members


        public static string GetImageHand(string hand)
        {
            // If InitializeImages leaves the table null, the lookup returns an empty string
            // instead of failing.
            if (images == null) InitializeImages();
            if (images == null) return string.Empty;

            // Linear scan for an exact, case-sensitive key match, so an unknown key also yields an
            // empty string.
            foreach (KeyValuePair<string, string> kvp in images)
            {
                if (kvp.Key != hand) continue;

                return kvp.Value;
            }

            return string.Empty;
        }

        public static Image GetImageFromBase64(string base64)
        {            
            Image image = null;

            // A null or empty string gives a null image, so a missing hand key ends up as a null
            // image for the caller.
            if (string.IsNullOrEmpty(base64)) return image;

            // Text that is not valid base64 makes Convert.FromBase64String throw a
            // FormatException, and nothing here catches it.
            byte[] imageBytes = Convert.FromBase64String(base64);
            using (System.IO.MemoryStream ms = new System.IO.MemoryStream(imageBytes))
            {
                image = new Bitmap(ms);
            }
            return image;
        }

        #endregion
    }
}
