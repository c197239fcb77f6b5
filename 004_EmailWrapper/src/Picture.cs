/*
 * Picture media for common image extensions, including both the .tif and .tiff spellings; all
 * loading comes from Media.
 */
namespace EmailWrapper
{
    [MediaAttribute(".jpg")]
    [MediaAttribute(".gif")]
    [MediaAttribute(".bmp")]
    [MediaAttribute(".tiff")]
    [MediaAttribute(".tif")]
    [MediaAttribute(".png")]
    [MediaAttribute(".jpeg")]
    public class Picture : Media
    {
        #region "constructor"
        public Picture()
            : base()
        {
            //nothing as of now
        }
        #endregion
    }
}
