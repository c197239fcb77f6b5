/*
 * Declares a progress callback that carries the sender and an integer percentage.
 */
namespace TelneRel.FTP
{
    public delegate void ProgressHandler(object sender, int percentage);
}
