using System.Diagnostics;
using System.Security.Principal;

namespace ExpertLauncher
{
    /// <summary>
    /// Holds no state; this constructor does nothing.
    /// </summary>
    public class ElevateProcess
    {
        public ElevateProcess()
        {
            
        }

        /// <summary>
        /// Starts the program elevated (the "runas" verb asks for consent). Returns its exit code when waiting,
        /// else 0 once it has started.
        /// </summary>
        public static int Create(string exePath, string commandLine, bool wait)
        {
            ProcessStartInfo startInfo = new ProcessStartInfo(exePath, commandLine);
            startInfo.UseShellExecute = true;
            startInfo.Verb = "runas";
            using (Process process = Process.Start(startInfo))
            {
                if (!wait)
                {
                    return 0;
                }
                process.WaitForExit();
                return process.ExitCode;
            }
        }
    }
}
