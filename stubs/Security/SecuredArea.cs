// Stand-in for the security pack's secured area: securedarea.txt in the local store holds the installed
// version on its first line and one line per secured-area user (DOMAIN\name, roles). LicenseManager moves the
// licence reference files that setup drops into the program's folder into the store's Licenses folder.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;

namespace Agilent.Bioanalyzer.SystemSecurity.SecuredArea
{
    public static class SecuredArea
    {
        // The version of the secured area that this security pack writes.
        internal const string CurrentVersion = "1.0";
        private const string AdminRole = "Admin";

        public static bool IsSetup { get { return LocalStore.Read("securedarea.txt").Count > 0; } }

        public static string InstalledVersion
        {
            get { return LocalStore.Read("securedarea.txt").Select(r => r[0]).FirstOrDefault(); }
        }

        internal static List<SecuredAreaUser> Users
        {
            get { return LocalStore.Read("securedarea.txt").Skip(1).Select(r => new SecuredAreaUser(r[0], r[1] == AdminRole)).ToList(); }
        }

        // Gives the user the administrator role, setting the secured area up first where it is not.
        public static void AddAdministrator(string account, string domain)
        {
            List<string[]> rows = LocalStore.Read("securedarea.txt");
            if (rows.Count == 0)
                rows.Add(new[] { CurrentVersion });
            string key = LocalStore.Key(domain, account);
            rows.RemoveAll(r => r.Length > 1 && r[0].ToUpperInvariant() == key);
            rows.Add(new[] { domain + "\\" + account, AdminRole });
            LocalStore.Write("securedarea.txt", rows);
        }

        // Brings the installed secured area, with its users, to the current version.
        public static void Migrate()
        {
            List<string[]> rows = LocalStore.Read("securedarea.txt");
            if (rows.Count == 0)
                rows.Add(null);
            rows[0] = new[] { CurrentVersion };
            LocalStore.Write("securedarea.txt", rows);
        }
    }

    public class SecuredAreaUser
    {
        public SecuredAreaUser(string name, bool hasRole2100Admin)
        {
            Name = name;
            HasRole2100Admin = hasRole2100Admin;
        }

        public string Name { get; private set; }

        public bool HasRole2100Admin { get; private set; }
    }

    public static class LicenseManager
    {
        public static bool FileExists(string fileName)
        {
            return File.Exists(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, fileName));
        }

        public static void MoveLicenseFile(string fileName)
        {
            string folder = Path.Combine(LocalStore.Folder, "Licenses");
            Directory.CreateDirectory(folder);
            string target = Path.Combine(folder, fileName);
            File.Delete(target);
            File.Move(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, fileName), target);
        }

        public static string LatestSecuredAreaVersion()
        {
            return SecuredArea.CurrentVersion;
        }
    }

    // Shows the progress of the migration that the user has agreed to, and closes when it is done.
    public class SecuredAreaMigrationForm : Form
    {
        public SecuredAreaMigrationForm()
        {
            Text = "Security Pack Migration";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterScreen;
            ClientSize = new System.Drawing.Size(360, 80);
            Controls.Add(new Label { Dock = DockStyle.Fill, TextAlign = System.Drawing.ContentAlignment.MiddleCenter,
                Text = "Migrating the Security Pack to version " + SecuredArea.CurrentVersion + "..." });
            Shown += delegate
            {
                Application.DoEvents();
                SecuredArea.Migrate();
                DialogResult = DialogResult.OK;
            };
        }
    }
}
