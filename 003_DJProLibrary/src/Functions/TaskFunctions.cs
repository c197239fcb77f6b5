using System.Threading.Tasks;

namespace DJProLibrary.Functions
{
    /// <summary>
    /// Utilities created to manage System.Threading.Tasks classes.
    /// </summary>
    public class TaskFunctions
    {
        /// <summary>
        /// Start a windows programs and return non-blocking task reference
        /// </summary>
        /// <param name="fileName">
        /// Program name with full path to be started
        /// </param>
        /// <param name="arguments">
        /// Commands line arguments
        /// </param>
        /// <returns>
        /// Task reference
        /// </returns>
        public static Task RunProcessAsync(string fileName, string arguments)
        {
            return RunProcessAsync(fileName, arguments, false);
        }
        /// <summary>
        /// Start a windows programs and return non-blocking task reference
        /// </summary>
        /// <param name="fileName">
        /// Program name with full path to be started
        /// </param>
        /// <param name="arguments">
        /// Commands line arguments
        /// </param>
        /// <param name="hidden">
        /// True to hidden window/False to show window
        /// </param>
        /// <returns>
        /// Task reference
        /// </returns>
        public static Task RunProcessAsync(string fileName, string arguments, bool hidden)
        {
            // The task completes when the process exits or when no new process is started, never with a fault.
            var tcs = new TaskCompletionSource<bool>();
            System.Diagnostics.Process process = null;
            if (hidden)
            {
                // Hiding the window requires UseShellExecute to be false, so a document or URL
                // cannot be opened in this mode, only an executable.
                process =
                new System.Diagnostics.Process
                {
                    StartInfo = { FileName = fileName, Arguments = arguments, CreateNoWindow = true, UseShellExecute = false },
                    EnableRaisingEvents = true
                };
            }
            else
            {
                process =
                new System.Diagnostics.Process
                {
                    StartInfo = { FileName = fileName, Arguments = arguments },
                    EnableRaisingEvents = true
                };
            }
            // EnableRaisingEvents must be true for Exited to fire; the handler is attached before
            // Start so a fast exit is still seen.
            process.Exited += (sender, args) =>
            {
                tcs.SetResult(true);
                process.Dispose();
            };
            // If Start throws, the exception reaches the caller directly and the task is never
            // returned.
            if (!process.Start())
            {
                tcs.TrySetResult(true);
                process.Dispose();
            }
            return tcs.Task;
        }
    }
}
