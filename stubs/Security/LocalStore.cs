// Part of the security pack stand-in: the local files that stand in for Windows accounts and the secured area.
// One folder (AGT_SECURITY_DIR, else "Security" in the program's folder) holds tab-separated text files.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace Agilent.Bioanalyzer.SystemSecurity
{
    internal static class LocalStore
    {
        public static string Folder
        {
            get
            {
                string folder = Environment.GetEnvironmentVariable("AGT_SECURITY_DIR")
                    ?? Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Security");
                Directory.CreateDirectory(folder);
                return folder;
            }
        }

        public static List<string[]> Read(string file)
        {
            string path = Path.Combine(Folder, file);
            if (!File.Exists(path))
                return new List<string[]>();
            return File.ReadAllLines(path).Where(l => l.Length > 0).Select(l => l.Split('\t')).ToList();
        }

        public static void Write(string file, IEnumerable<string[]> rows)
        {
            File.WriteAllLines(Path.Combine(Folder, file), rows.Select(r => string.Join("\t", r)));
        }

        // Account names are "DOMAIN\name", compared without case as Windows does.
        public static string Key(string domain, string account)
        {
            return (domain + "\\" + account).ToUpperInvariant();
        }
    }
}
