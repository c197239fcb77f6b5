using System;

namespace EmailWrapper
{
    /// <summary>
    /// This attribute is used by all Media types, it includes the valid extension
    /// </summary>
    [System.AttributeUsage(System.AttributeTargets.Class, AllowMultiple = true)]
    public class MediaAttribute : Attribute
    {
        public string MediaType { get; set; }
        /// <summary>
        /// The extension is matched as given, with its leading dot, for example ".jpg".
        /// </summary>
        public MediaAttribute(string sType)
        {
            MediaType = sType;
        }
    }
}
