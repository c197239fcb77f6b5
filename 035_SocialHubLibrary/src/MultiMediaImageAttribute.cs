using System;

using System.Drawing;

namespace SocialHubLibrary
{
    /// <summary>
    /// Attaches an image to a multimedia type, used as the image shown in the cell of the parent
    /// data source's column.
    /// </summary>
    public class MultiMediaImageAttribute : Attribute
    {
        /// <summary>
        /// Image cell of column parent datasource
        /// </summary>
        public Image Image { get; set; }
        /// <summary>
        /// Only Class Constructor 
        /// </summary>
        public MultiMediaImageAttribute(Image img)
        {
            Image = img;
        }

    }
}
