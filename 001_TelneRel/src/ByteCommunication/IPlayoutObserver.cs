/*
 * Receiver of transport actions: cue by default, by index or by guid, play, stop, pause, rewind,
 * fast forward, play speed, frame skip, seek in seconds, record, stop-at-end and loop.
 */
namespace TelneRel.ByteCommunication
{
    public interface IPlayoutObserver
    {
        void Cue();

        void Cue(int index);
        void Cue(string guid);

        void Play();

        void Stop();

        void Pause();

        void Rewind();

        void FastForward();

        void PlaySpeed(double speed);

        void SkipFrames(int frames);

        void Goto(double seconds);

        void Record();

        void SetStopAtEnd(bool value);

        void SetLoop(bool value);
    }
}
