/*
 * Outcomes of running a process: success, hang, exit code, custom error or timeout.
 */
using System.Management;
using System.Threading;
using System.Security.Principal;

namespace TelneRel.Diagnostics
{
    public enum ENUM_ProcessResult { Succesfull, Hang, ExitCode, CustomError, Timeout };

}
