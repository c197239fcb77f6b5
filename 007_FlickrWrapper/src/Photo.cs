using System;
using System.Drawing;

namespace FlickrWrapper
{
    /// <summary>A photo found by a search: who took it and when, its title, the owner's icon and the photo's address.</summary>
    public class Photo
    {
        public string Id { get; set; }
        public DateTime Datetime { get; set; }
        public string Title { get; set; }
        public string UserId { get; set; }
        public Image Picture { get; set; }
        public string URL { get; set; }
    }
}
