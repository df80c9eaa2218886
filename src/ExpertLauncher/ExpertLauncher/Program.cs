/*
 * Main runs one setup step chosen by its first argument, or else launches the expert application,
 * and returns a process exit code either way. RunStep turns each setup step into 0 on success and
 * 1 on any exception, so the process that started this one can read the outcome from the exit
 * code. The ApplicationData built from the arguments supplies the account, domain, password,
 * licence flag and display name, and it is disposed on every return path.
 */
using System;
using System.Security.Principal;
using System.Windows.Forms;
using Agilent.Bioanalyzer.SystemSecurity;
using Agilent.Bioanalyzer.SystemSecurity.SecuredArea;

[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("Launcher.Tests")]

namespace ExpertLauncher
{
    static class Program
    {
        /// <summary>
        /// Runs the setup step that the launcher passes to itself and returns its code, 0 for success;
        /// otherwise starts the application, under the generic system account where the Security Pack is
        /// licensed.
        /// </summary>
        [STAThread]
        internal static int Main(string[] args)
        {
            using (ApplicationData data = new ApplicationData(args))
            {
                // Windows passes "\addtoadmingroup" as written; Mono's argument parsing drops the backslash.
                switch (args.Length > 0 ? "\\" + args[0].TrimStart('\\') : "")
                {
                    // This step opens the account through User and disposes it after the group
                    // change, while the next step gets the account from UserInfo.Create before
                    // adding it to the same group.
                    case "\\addtoadmingroup":
                        return RunStep(delegate
                        {
                            using (User systemUser = new User(data.Account, data.Domain, data.Password))
                            {
                                systemUser.UserInfo.AddToGroup(WellKnownSidType.BuiltinAdministratorsSid);
                            }
                        });
                    case "\\securedareasetupuser":
                        return RunStep(delegate
                        {
                            UserInfo.Create(data.Account, data.Domain, data.Password).AddToGroup(WellKnownSidType.BuiltinAdministratorsSid);
                        });
                    case "\\securedareasetupadmin":
                        // This step adds the current Windows user, not the configured account, as
                        // a secured-area administrator.
                        return RunStep(delegate { SecuredArea.AddAdministrator(Environment.UserName, Environment.UserDomainName); });
                }
                // Any other argument, or none, falls through to the launch; a launch failure shows
                // a message box and returns 1.
                try
                {
                    if (data.IsSecurityPackLicensed)
                    {
                        data.StartExpertApplicationWithLogon();
                        // StartExpertApplicationWithLogon returns no code, so 0 here only means
                        // that the call did not throw.
                        return 0;
                    }
                    return data.StartExpertApplication();
                }
                catch (Exception ex)
                {
                    MessageBox.Show(ex.Message, data.ExpertName + " Launcher", MessageBoxButtons.OK, MessageBoxIcon.Stop);
                    return 1;
                }
            }
        }

        private static int RunStep(Action step)
        {
            try
            {
                step();
                return 0;
            }
            catch (Exception)
            {
                return 1;
            }
        }
    }
}
