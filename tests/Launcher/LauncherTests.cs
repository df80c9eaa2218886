/*
 * Integration tests that start the launcher in-process, through Program.Main or an ApplicationData
 * instance, and then inspect the files it leaves in a per-test security store. The constructor
 * creates a fresh temp folder and points the AGT_SECURITY_DIR and AGT_TRACE_FILE environment
 * variables into it, and Dispose clears both variables and deletes the folder. ShellArgs writes
 * shell commands to a file and passes its path with --commands, so each test decides how the shell
 * behaves and what exit code it returns.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Threading;
using Agilent.Bioanalyzer.SystemSecurity;
using ExpertLauncher;
using Xunit;

namespace Launcher.Tests
{
    // The launcher as the user starts it: each test has its own security store, and the shell (Host.exe in the
    // program's folder) runs a command file that ends it.
    public class LauncherTests : IDisposable
    {
        /// <summary>
        /// The "N" format gives 32 hex digits without hyphens; xUnit builds a new instance for each
        /// test, so each test gets its own folder.
        /// </summary>
        private readonly string dir_ = Path.Combine(Path.GetTempPath(), "launcher-" + Guid.NewGuid().ToString("N"));

        public LauncherTests()
        {
            Directory.CreateDirectory(dir_);
            Environment.SetEnvironmentVariable("AGT_SECURITY_DIR", Path.Combine(dir_, "security"));
            Environment.SetEnvironmentVariable("AGT_TRACE_FILE", Path.Combine(dir_, "trace.log"));
        }

        public void Dispose()
        {
            Environment.SetEnvironmentVariable("AGT_SECURITY_DIR", null);
            Environment.SetEnvironmentVariable("AGT_TRACE_FILE", null);
            // An IOException, as when a file is still open, is ignored so that cleanup never fails
            // a test.
            try
            {
                Directory.Delete(dir_, true);
            }
            catch (IOException)
            {
            }
        }

        private string Store(string file)
        {
            return Path.Combine(dir_, "security", file);
        }

        private string[] ShellArgs(params string[] commands)
        {
            // Every call rewrites the same commands.txt, so only the latest command list is used.
            string file = Path.Combine(dir_, "commands.txt");
            File.WriteAllLines(file, commands);
            return new[] { "--commands", file };
        }

        [Fact]
        public void StartRunsTheShellAndReturnsItsExitCode()
        {
            Assert.Equal(7, Program.Main(ShellArgs("exit 7")));
            // The licence refuses the Security Pack, so no account was set up for a logon.
            Assert.False(File.Exists(Store("accounts.txt")));
        }

        [Fact]
        public void StartMovesTheReferenceFileOutOfTheProgramFolder()
        {
            // The reference file is put in the program's base folder; the test expects it gone
            // from there and its contents kept under Licenses in the store.
            string reference = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "2100 expert IQ Reference.ref");
            File.WriteAllText(reference, "reference");
            using (ApplicationData data = new ApplicationData(ShellArgs("exit 0")))
            {
                Assert.Equal(0, data.StartExpertApplication());
            }
            Assert.False(File.Exists(reference));
            Assert.Equal("reference", File.ReadAllText(Store("Licenses/2100 expert IQ Reference.ref")));
        }

        [Fact]
        public void StartWithLogonSetsUpTheSystemAccountAndAdministratorThenStartsTheShell()
        {
            // The generic system account is the user these tests run as, so the start happens in this process.
            Directory.CreateDirectory(Path.Combine(dir_, "security"));
            // One tab-separated line of user, domain and password, matching the account running
            // the tests, so that IsCurrentUser2100System holds.
            File.WriteAllText(Store("service.txt"), Environment.UserName + "\t" + Environment.UserDomainName + "\tsecret\n");
            string shot = Path.Combine(dir_, "shell.png");
            using (ApplicationData data = new ApplicationData(ShellArgs("screenshot " + shot, "exit 0")))
            {
                data.StartExpertApplicationWithLogon();

                Assert.True(data.IsCurrentUser2100System);
                // S-1-5-32-544 is the well-known SID of the built-in Administrators group.
                Assert.Contains("S-1-5-32-544", File.ReadAllText(Store("accounts.txt")));
                Assert.Contains(new BASecurityService().Users, user => user.HasRole2100Admin);
                Assert.False(data.IsSecuredAreaMigrationRequired);
            }
            // The shell is not waited for: it shows its window and takes the screenshot.
            Stopwatch watch = Stopwatch.StartNew();
            // Polls every 200 ms for up to 60 seconds, because the shell is still running after
            // the using block ends.
            while (!File.Exists(shot) && watch.Elapsed < TimeSpan.FromSeconds(60))
                Thread.Sleep(200);
            Assert.True(File.Exists(shot));
        }

        [Fact]
        public void SetupSwitchesRunTheirStepAndReturnItsCode()
        {
            // Adding to the Administrators group needs the account, which the user setup makes.
            Assert.Equal(1, Program.Main(new[] { "\\addtoadmingroup" }));
            // Order matters: this step creates the account, so the next \addtoadmingroup returns 0
            // where the first one returned 1.
            Assert.Equal(0, Program.Main(new[] { "\\securedareasetupuser" }));
            Assert.Equal(0, Program.Main(new[] { "\\addtoadmingroup" }));
            Assert.Contains("S-1-5-32-544", File.ReadAllText(Store("accounts.txt")));

            Assert.Equal(0, Program.Main(new[] { "\\securedareasetupadmin" }));
            Assert.Contains(new BASecurityService().Users, user => user.HasRole2100Admin && user.Name.EndsWith("\\" + Environment.UserName));
        }

        [Fact]
        public void MigrateSecuredAreaBringsAnOlderSecuredAreaToTheLatestVersion()
        {
            Directory.CreateDirectory(Path.Combine(dir_, "security"));
            // A version line followed by one tab-separated user and role line; the test expects
            // this version to count as older than the latest.
            File.WriteAllLines(Store("securedarea.txt"), new[] { "0.9", "LAB\\admin\tAdmin" });
            // No arguments, so no command file is given and only the migration members are used.
            using (ApplicationData data = new ApplicationData(new string[0]))
            {
                Assert.True(data.IsSecuredAreaMigrationRequired);
                data.MigrateSecuredArea();
                Assert.False(data.IsSecuredAreaMigrationRequired);
            }
            Assert.Contains(new BASecurityService().Users, user => user.Name == "LAB\\admin" && user.HasRole2100Admin);
        }
    }
}
