/*
 * Starts the Host.exe shell that sits next to the launcher, either directly or under a shared
 * system account whose name, domain and password come from the security service.
 * StartExpertApplication handles a license reference file: it moves that file before starting, and
 * on Vista or later a non-admin process first relaunches itself elevated.
 * StartExpertApplicationWithLogon makes sure the system account is valid and in Administrators and
 * that some user holds the admin role. It then starts Host.exe when running elevated as that
 * account, or else relaunches the launcher under that account with the same arguments. Helper runs
 * of the launcher are awaited, and a nonzero exit code becomes an exception.
 */
using System;
using System.Diagnostics;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using System.Security;
using System.Security.Principal;
using Agilent.Bioanalyzer.Diagnostics;
using Agilent.Bioanalyzer.SystemSecurity;
using Agilent.Bioanalyzer.SystemSecurity.SecuredArea;

namespace ExpertLauncher
{
	class ApplicationData
        : IDisposable
	{
        private Interop.agtlicensewrapper.AgtLicenseWrapperClass licenceWrapper_;
		/// <summary>
		/// Created in the constructor and reset before each process start and each message box.
		/// </summary>
		private readonly SystemWaitCursor systemCursor_;
		private static CodesiteTrace trace_ = new CodesiteTrace("ExpertLauncher", System.Drawing.Color.Firebrick);
        private string commandLine_;
        private string executableName_;
		/// <summary>
		/// Major version 6 or higher means Vista or later, where elevation prompts and the runas
		/// verb apply.
		/// </summary>
		private bool systemIsMinimumVista_;
		private readonly BASecurityService service_;
		private readonly ExpertEnvironment environment_;

		/// <summary>
		/// Shows the wait cursor until the application starts. The application is the shell, Host.exe in the
		/// launcher's folder; it gets the launcher's own arguments.
		/// </summary>
		public ApplicationData(string[] args)
		{
			systemCursor_ = new SystemWaitCursor();
			service_ = new BASecurityService();
			environment_ = new ExpertEnvironment();
			licenceWrapper_ = new Interop.agtlicensewrapper.AgtLicenseWrapperClass();
			systemIsMinimumVista_ = Environment.OSVersion.Version.Major >= 6;
			// Example: a launcher at dir\Launcher.exe gives dir\Host.exe.
			executableName_ = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(CurrentProcess), "Host.exe");
			// Empty arguments and arguments containing spaces are wrapped in quotes. Example: {"a
			// b", "", "c"} becomes "a b" "" c.
			commandLine_ = string.Join(" ", Array.ConvertAll(args, arg => arg.Length == 0 || arg.IndexOf(' ') >= 0 ? "\"" + arg + "\"" : arg));
		}

		/// <summary>
		/// When waitForExit is set, this returns the child's exit code; otherwise it returns 0
		/// right after the start. The Process object is disposed in both cases, but the started
		/// program keeps running.
		/// </summary>
		private int StartApplication(ProcessStartInfo startInfo, [MarshalAs(UnmanagedType.U1)] bool waitForExit)
		{
			Process process = null;
			systemCursor_.Reset();

			using (process = new Process())
			{
				process.StartInfo = startInfo;
				process.Start();

				if (waitForExit)
				{
					process.WaitForExit();

					return process.ExitCode;

				}
				else
				{
					return 0;
				}
			}
		}

        public int StartApplication(string executablePath, string commandLine, [MarshalAs(UnmanagedType.U1)] bool runasAdmin)
		{
			ProcessStartInfo startInfo = null;
			startInfo = new ProcessStartInfo();
            startInfo.FileName = executablePath;
			startInfo.Arguments = commandLine;
			startInfo.WorkingDirectory = Environment.CurrentDirectory;
			// Shell execution is needed for the runas verb to take effect.
			startInfo.UseShellExecute = true;
			if (runasAdmin && systemIsMinimumVista_)
			{
				startInfo.Verb = "runas";
			}
			// Always waits, so callers get the child's real exit code.
			return StartApplication(startInfo, true);
		}

        public int StartApplication(string executablePath, string commandLine)
        {
            return StartApplication(executablePath, commandLine, false); 
        }

        public int StartExpertApplication()
        {
            // The reference file is moved only by an administrator process on Vista or later. A
            // non-admin process relaunches itself elevated without waiting and returns 0 without
            // starting Host.exe.
            if (LicenseManager.FileExists("2100 expert IQ Reference.ref"))
            {
                if (this.systemIsMinimumVista_ && !this.IsElevated)
                {
                    return (int)ElevateProcess.Create(this.CurrentProcess, this.CommandLine, false);
                }
                LicenseManager.MoveLicenseFile("2100 expert IQ Reference.ref");
            }
            // Blocks until Host.exe exits and returns its exit code.
            return this.StartApplication(ExecutableName, CommandLine);
        }

        public void StartExpertApplicationWithLogon()
		{
			// Add the generic system user to the Administrators group.
			try
			{
				// If this constructor or anything inside the block throws, the outer catch runs
				// the user setup helper.
				using (User systemUser = new User(Account, Domain, Password))
				{
					try
					{
						systemUser.UserInfo.AddToGroup(WellKnownSidType.BuiltinAdministratorsSid);
					}
					catch (Exception ex)
					{
						trace_.TraceWarning("User \\\\" + Domain + "\\" + Account + " failed to be added to Administrator group [" + ex.Message + "]");

                        // A nonzero exit here throws inside the outer try. The outer catch then
                        // takes over, logs the account as invalid and runs the user setup helper
                        // as well.
                        if (0 != StartApplication(CurrentProcess, "\\addtoadmingroup", true))
                        {
                            throw new Exception("Adding generic system user to Administrators group failed.");
                        }
					}
				}
			}
			catch (Exception ex)
			{
				trace_.TraceWarning("User \\\\" + Domain + "\\" + Account + " is not valid [" + ex.Message + "]");

                // An exception thrown here leaves the method, so nothing else is launched.
                if (0 != StartApplication(CurrentProcess, "\\securedareasetupuser", true))
                {
                    throw new Exception("Security Pack generic user setup was not completed successfully.");
                }
			}
			
            // Set up a Security Pack administrator if no user has the administrator role yet.
            bool anyUserHasAdminRole = false;
            // A separate service instance from service_, disposed at the end of this block.
            using (BASecurityService service = new BASecurityService())
            {
                foreach (SecuredAreaUser securedAreaUser in service.Users)
                {
                    if (securedAreaUser.HasRole2100Admin)
                    {
                        anyUserHasAdminRole = true;
                    }
                }
                // Because of short-circuiting, the admin setup helper runs only when no listed
                // user holds the admin role.
                if (!(anyUserHasAdminRole) && 0 != StartApplication(CurrentProcess, "\\securedareasetupadmin", true))
                {
                    throw new Exception("Security Pack Administrator setup was not completed successfully.");
                }

                if (IsCurrentUser2100System)
                {
                    // The elevated copy is not awaited, and this process ends the method without
                    // starting Host.exe.
                    if (this.systemIsMinimumVista_ && !this.IsElevated)
                    {
                        // Restart the current process elevated with the same command line
                        ElevateProcess.Create(this.CurrentProcess, this.CommandLine, false);
                    }
                    else
                    {
                        // Ensure that generic system account can print to shared printers
                        EnablePrinters(this.Account);

                        // The version is checked again after each migration, so the question
                        // repeats until the versions match. Answering No returns without starting
                        // anything.
                        while (IsSecuredAreaMigrationRequired)
                        {
                            systemCursor_.Reset();
                            if (MessageBox.Show(string.Format("A new Security Pack version was detected.\r\n" +
                                                                "In order to use {0} application it is required\r\n" +
                                                                "to migrate the existing Security Pack to this new version.\r\n\r\n" +
                                                                "Do you want to start the migration process?", ExpertName),
                                                                string.Format("{0} Launcher - Security Pack Migration", ExpertName),
                                                                MessageBoxButtons.YesNo,
                                                                MessageBoxIcon.Question,
                                                                MessageBoxDefaultButton.Button1) == DialogResult.No)
                            {
                                return;
                            }
                            else
                            {
                                this.MigrateSecuredArea();
                            }
                        }

                        ProcessStartInfo startInfo = null;
                        startInfo = new ProcessStartInfo();
                        startInfo.FileName = this.ExecutableName;
                        startInfo.Arguments = this.CommandLine;
                        startInfo.LoadUserProfile = false;
                        // With shell execution off, Host.exe runs under the current account, which
                        // at this point is the system account.
                        startInfo.UseShellExecute = false;

                        int defaultSystemVariables = startInfo.EnvironmentVariables.Count;

                        // An unreadable temp folder shows a message instead. In that case neither
                        // the license move nor the start happens.
                        if (IsTempFolderWritable())
                        {
                            if (LicenseManager.FileExists("2100 expert IQ Reference for Security Pack.ref"))
                            {
                                LicenseManager.MoveLicenseFile("2100 expert IQ Reference for Security Pack.ref");
                            }
                            // Start the Expert software.
                            StartApplication(startInfo, false);								
                        }
                    }
                }
                else
                {
                    ProcessStartInfo startInfo = null;
                    startInfo = new ProcessStartInfo();
                    // The launcher itself, not Host.exe, is started under the system account. It
                    // receives the same arguments, so that account repeats these checks.
                    startInfo.FileName = this.CurrentProcess;
                    startInfo.Arguments = this.CommandLine;

                    // Encapsulate security information in new ProcessStartInfo.  We will make a
                    // recursive call to StartExpertApplicationWithLogon using that same account.
                    startInfo.UserName = Account;
                    startInfo.Domain = Domain;
                    // A new SecureString is built on each read of this property.
                    startInfo.Password = SecuredPassword;
                    startInfo.LoadUserProfile = true;
                    startInfo.UseShellExecute = false;
                    startInfo.WorkingDirectory = System.IO.Directory.GetCurrentDirectory();

                    int defaultSystemVariables = startInfo.EnvironmentVariables.Count;

                    StartApplication(startInfo, false);
                }
            }
        }

        public void MigrateSecuredArea()
        {
            SecuredAreaMigrationForm frm = null;
            // Handles pending window messages before the modal dialog blocks.
            Application.DoEvents();
            frm = new SecuredAreaMigrationForm();
            frm.ShowDialog();
        }

        public string Account
        {
            get
            {
                return service_.CabSystemAccount;
            }
        }

        public string CommandLine
        {
            get
            {
                return commandLine_;
            }
        }

		public string Domain
		{
			get
			{
				return service_.CabSystemDomain;
			}
		}

        public string ExecutableName
        {
            get
            {
                return executableName_;
            }
        }

        public string CurrentProcess
        {
            get
            {
                // Strips "vshost." from the path, so "App.vshost.exe" becomes "App.exe". The launcher's own
                // assembly: under Mono the process's main module is the runtime.
                return typeof(ApplicationData).Assembly.Location.Replace("vshost.","");
            }
        }

		public bool IsCurrentUser2100System
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get 
			{
				try
				{
					using (UserInfo systemUser = new UserInfo(Account, Domain))
					{
						// True only when the configured account's SID equals the current process
						// user's SID. Any exception, such as an unresolvable account, yields
						// false.
						return systemUser.Sid == new User().UserInfo.Sid;
					}
				}
				catch (Exception ex)
				{
					trace_.TraceWarning("User \\\\" + Domain + "\\" + Account + " is not a valid account [" + ex.Message + "]");

					return false;
				}
			}
		}

        public bool IsElevated
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                using (User currentUser = new User())
                {
                    // With UAC on, the Administrator role is reported only for an elevated token,
                    // so a non-elevated admin gives false.
                    return currentUser.Principal.IsInRole(WindowsBuiltInRole.Administrator);
                }
            }
        }

        public bool IsSecuredAreaSetup
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return SecuredArea.IsSetup;
            }
        }

        public string InstalledSecuredAreaVersion
        {
            get
            {
                return SecuredArea.InstalledVersion;
            }
        }

        public bool IsSecuredAreaMigrationRequired
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                // A plain string comparison, so any difference, including null against a value,
                // requires migration.
                return InstalledSecuredAreaVersion != LicenseManager.LatestSecuredAreaVersion();
            }
        }

        public bool IsSecurityPackLicensed
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return environment_.SecurityPackIsLicensed;
            }
        }

        public string Password
        {
            get
            {
                return service_.CabSystemPassword;
            }
        }

        public string ExpertName
        {
            get
            {
                return environment_.Name;
            }
        }

		public SecureString SecuredPassword
		{
			get
			{
				int i;
				string password = null;
				SecureString securedPassword = null;


				password = null;
				securedPassword = new SecureString();
				password = this.Password;

				// Copies the plain password character by character into the secure string.
				for (i = 0; i < password.Length; i++)
				{
					char ch = password[i];
					securedPassword.AppendChar(ch);
				}

				return securedPassword;
			}
		}

		private void EnablePrinters(string account)
		{
			try
			{
				// Only Win32 errors are logged and swallowed; other exceptions propagate to the
				// caller.
				ExpertEnvironment.EnablePrinters(account);
			}
			catch (System.ComponentModel.Win32Exception ex)
			{
				trace_.TraceWarning("Unable to enumerate available printers [" + ex.Message + "]");
			}
		}

		[return: MarshalAs(UnmanagedType.U1)]
		private bool IsTempFolderWritable()
		{
			try
			{
				// Writability is probed by creating and deleting a temp file. Any failure shows
				// the message and returns false.
				string tempFile = System.IO.Path.GetTempFileName();
				System.IO.File.Delete(tempFile);

				return true;
			}
			catch (Exception)
			{
				systemCursor_.Reset();
				MessageBox.Show("The user folders (e.g. temporary folder, desktop) of the currently logged on user can't be accessed by " + this.environment_.Name + " due to missing access rights for the administrators group.\r\n" +
								   "Please make sure that the logged on user allows access to its user folders for the administrator group. " +
								   "Do not use the built-in Windows Administrator account for log on.\r\n\r\n" +
								   "Please contact your local administrator to resolve the issue.",
								   this.environment_.Name + " - Unable to start application",
								   MessageBoxButtons.OK,
								   MessageBoxIcon.Stop);

				return false;
			}
		}

        public void ReleaseResources()
        {
        }

        /// <summary>
        /// The nested try/finally blocks dispose service_ and the cursor even if an earlier step
        /// throws.
        /// </summary>
        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            if (disposing)
            {
                try
                {
                    ReleaseResources();
                }
                finally
                {
                    try
                    {
                        ((IDisposable)service_).Dispose();
                    }
                    finally
                    {
                        try
                        {
                            systemCursor_.Dispose();
                        }
                        finally
                        {
                        }
                    }
                }
            }
        }

        public void Dispose()
        {
            this.Dispose(true);
            System.GC.SuppressFinalize(this);
        }

    }
}
