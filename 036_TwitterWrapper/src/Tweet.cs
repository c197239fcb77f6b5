using System;
using System.Drawing;

namespace TwitterWrapper
{
    /// <summary>A post found by a search: when and by whom, its text, the poster's picture and the post's first photo or video.</summary>
    public class Tweet
    {
        public decimal Id { get; set; }
        public DateTime Datetime { get; set; }
        public string Message { get; set; }
        public string Name { get; set; }
        public Image Picture { get; set; }
        public Media Media { get; set; }
    }

    /// <summary>How a post's sender is named: display name, @screen name or numeric id.</summary>
    public enum EnumTwitterUser
    {
        DisplayName,
        ScreenName,
        IdName
    }
}
