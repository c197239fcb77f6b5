/*
 * Audio media for .mp3 and .wav attachments; all behavior comes from Media.
 */
namespace EmailWrapper
{
    [MediaAttribute(".mp3")]
    [MediaAttribute(".wav")]
    public class Audio : Media
    {
        #region "constructor"
        public Audio()
            : base()
        {
            //nothing as of now
        }
        #endregion
    }
}
