// Stand-in for the framework's registry access (Interop.AgtRegAccess.CRegAccess): the application's settings
// as "name=value" lines in a settings file. The file is seeded from the plain default install/Settings.default
// of the repository; a relative InstallDirectory there is taken from that default's folder, and $(InstallDirectory)
// in a later value stands for it.
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace Interop.AgtRegAccess
{
    public class CRegAccess
    {
        private readonly Dictionary<string, string> values_ = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        private readonly string file_;

        public CRegAccess() : this(DefaultFile) { }

        public CRegAccess(string file)
        {
            file_ = file;
            if (!File.Exists(file_))
                Seed(file_);
            foreach (string line in File.ReadAllLines(file_))
            {
                int eq = line.IndexOf('=');
                if (eq > 0)
                    values_[line.Substring(0, eq).Trim()] = line.Substring(eq + 1);
            }
        }

        /// <summary>The settings file: AGT_SETTINGS, else Settings.ini in the program's folder.</summary>
        public static string DefaultFile
        {
            get
            {
                return Environment.GetEnvironmentVariable("AGT_SETTINGS")
                    ?? Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Settings.ini");
            }
        }

        /// <summary>The repository's default settings, beside the program's folder.</summary>
        public static string DefaultsFile
        {
            get { return Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "install", "Settings.default")); }
        }

        private static void Seed(string file)
        {
            var text = new StringBuilder();
            string defaults = DefaultsFile;
            string installDirectory = "";
            foreach (string line in File.ReadAllLines(defaults))
            {
                if (line.StartsWith("InstallDirectory=", StringComparison.OrdinalIgnoreCase))
                {
                    string dir = line.Substring("InstallDirectory=".Length);
                    installDirectory = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(defaults), dir)).TrimEnd('/');
                    text.AppendLine("InstallDirectory=" + installDirectory);
                }
                else
                    text.AppendLine(line.Replace("$(InstallDirectory)", installDirectory));
            }
            Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(file)));
            File.WriteAllText(file, text.ToString());
        }

        /// <summary>True when the setting exists; otherwise value is "".</summary>
        public bool GetValue(string name, ref object value)
        {
            string text;
            bool exists = values_.TryGetValue(name, out text);
            value = exists ? text : "";
            return exists;
        }

        public void SetValue(string name, object value)
        {
            values_[name] = Convert.ToString(value);
        }

        public void SaveAll()
        {
            var text = new StringBuilder();
            foreach (KeyValuePair<string, string> pair in values_)
                text.Append(pair.Key).Append('=').AppendLine(pair.Value);
            File.WriteAllText(file_, text.ToString());
        }
    }
}
