/*
 * Video media for .avi, .mpeg, .mpg, .mxf and .mp4 attachments, with no behavior beyond Media.
 */
namespace EmailWrapper
{
    [MediaAttribute(".avi")]
    [MediaAttribute(".mpeg")]
    [MediaAttribute(".mpg")]
    [MediaAttribute(".mxf")]
    [MediaAttribute(".mp4")]
    public class Video : Media
    {
        #region "constructor"
        public Video()
            : base()
        {
            //nothing as of now
        }
        #endregion
    }
}
