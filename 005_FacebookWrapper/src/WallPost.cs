using System;
using System.Drawing;

namespace FacebookWrapper
{
    /// <summary>A post of a wall, news feed or page: when and by whom, its text, the poster's picture and the post's first attachment's media.</summary>
    public class WallPost
    {
        public string Id { get; set; }
        public DateTime Datetime { get; set; }
        public string Message { get; set; }
        public string Name { get; set; }
        public Image Picture { get; set; }
        public Media Media { get; set; }
    }

    /// <summary>A page the user manages.</summary>
    public class Account
    {
        public string Id { get; set; }
        public string Name { get; set; }
    }

    /// <summary>A post's attachment: its title, description, address and media.</summary>
    public class Attachment
    {
        public string Title { get; set; }
        public string Description { get; set; }
        public string URL { get; set; }
        public Media Media { get; set; }
    }
}
