// Stand-in for the role/security manager (Interop.RSManager) and its feature clients
// (Interop.AgtFSProviderUtils): a user's role and its features come from a role file (Roles.ini).
// Features that would let a run proceed without a licence are denied in every role.
using System;
using System.Collections.Generic;
using System.IO;
using Interop.RSManager;

namespace Interop.RSManager
{
    /// <summary>What a feature client asks the manager when its features are set.</summary>
    public interface IFSAccess
    {
        string Role { get; }
        bool IsFeatureEnabled(string feature);
    }

    public interface IRSM
    {
        void Refresh();
    }

    /// <summary>Implemented by the feature classes that register with the manager.</summary>
    public interface IFSClient
    {
        void SetFeatures(IFSAccess access);
    }

    /// <summary>
    /// Holds the registered feature clients and hands each enabled one the current user's role
    /// (SetFeatures) on Register, SetClientEnabled(True), SetDC, ReleaseDC and Refresh while Active.
    /// </summary>
    public class RSM : IRSM, IFSAccess
    {
        private static readonly string[] LicenceFeatures = { "CanUserRunWithOutLicense", "IgnoreModuleLicenses" };
        private readonly Dictionary<string, bool> features = new Dictionary<string, bool>(StringComparer.OrdinalIgnoreCase);
        private readonly List<IFSClient> clients = new List<IFSClient>();
        private readonly HashSet<IFSClient> enabled = new HashSet<IFSClient>();
        private bool active = true;

        /// <summary>Reads the role of userId from roleFile (an INI file; see Roles.ini).</summary>
        public RSM(string roleFile, string userId)
        {
            Dictionary<string, Dictionary<string, string>> ini = ReadIni(roleFile);
            Dictionary<string, string> users;
            string role = null;
            if (ini.TryGetValue("Users", out users) && !users.TryGetValue(userId ?? "", out role))
                users.TryGetValue("*", out role);
            Role = role ?? "";
            Dictionary<string, string> granted;
            if (ini.TryGetValue(Role, out granted))
                foreach (KeyValuePair<string, string> f in granted)
                    features[f.Key] = f.Value.Trim() == "1" || f.Value.Trim().Equals("true", StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>The role file that ships beside this assembly.</summary>
        public static string DefaultRoleFile
        {
            get { return Path.Combine(Path.GetDirectoryName(typeof(RSM).Assembly.Location), "Roles.ini"); }
        }

        public string Role { get; private set; }

        public object DC { get; private set; }

        public bool IgnoreReadOnlyFlag { get; set; }

        public bool IsFeatureEnabled(string feature)
        {
            if (Array.IndexOf(LicenceFeatures, feature) >= 0) return false;
            bool value;
            return features.TryGetValue(feature, out value) && value;
        }

        public bool Active
        {
            get { return active; }
            set { active = value; if (value) Refresh(); }
        }

        public void Register(object client)
        {
            var c = client as IFSClient;
            if (c == null || clients.Contains(c)) return;
            clients.Add(c);
            c.SetFeatures(this);
        }

        public void UnRegister(object client)
        {
            var c = client as IFSClient;
            if (c == null) return;
            clients.Remove(c);
            enabled.Remove(c);
        }

        public void SetClientEnabled(object client, bool enable)
        {
            var c = client as IFSClient;
            if (c == null) return;
            if (!enable) { enabled.Remove(c); return; }
            if (!clients.Contains(c)) clients.Add(c);
            enabled.Add(c);
            if (active) c.SetFeatures(this);
        }

        public void SetDC(object dc)
        {
            DC = dc;
            if (active) Refresh();
        }

        public void ReleaseDC()
        {
            DC = null;
            IgnoreReadOnlyFlag = false;
        }

        public void Refresh()
        {
            foreach (IFSClient c in new List<IFSClient>(enabled)) c.SetFeatures(this);
        }

        private static Dictionary<string, Dictionary<string, string>> ReadIni(string file)
        {
            var sections = new Dictionary<string, Dictionary<string, string>>(StringComparer.OrdinalIgnoreCase);
            Dictionary<string, string> current = null;
            if (!File.Exists(file)) return sections;
            foreach (string raw in File.ReadAllLines(file))
            {
                string line = raw.Trim();
                if (line.Length == 0 || line.StartsWith(";")) continue;
                if (line.StartsWith("[") && line.EndsWith("]"))
                {
                    current = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
                    sections[line.Substring(1, line.Length - 2).Trim()] = current;
                    continue;
                }
                int eq = line.IndexOf('=');
                if (current != null && eq > 0) current[line.Substring(0, eq).Trim()] = line.Substring(eq + 1).Trim();
            }
            return sections;
        }
    }
}

namespace Interop.AgtFSProviderUtils
{
    public delegate void SetFeaturesEventHandler(IFSAccess pFSAccess);

    /// <summary>Common part of the feature clients: keeps the access the manager handed in until Clear.</summary>
    public abstract class FeatureClient : IFSClient
    {
        private IFSAccess access;

        public event SetFeaturesEventHandler SetFeatures;

        void IFSClient.SetFeatures(IFSAccess fsAccess)
        {
            access = fsAccess;
            SetFeatures?.Invoke(fsAccess);
        }

        public void Clear()
        {
            access = null;
        }

        protected bool Feature(string name)
        {
            return access != null && access.IsFeatureEnabled(name);
        }
    }

    public class CDataMethodFeatures : FeatureClient
    {
        public bool CanSeeCollapseExpandAll { get { return Feature("CanSeeCollapseExpandAll"); } }
        public bool CanSeeImportBiosizingFiles { get { return Feature("CanSeeImportBiosizingFiles"); } }
        public bool CanExportToDB { get { return Feature("CanExportToDB"); } }
        public bool CanSeeRawDataTab { get { return Feature("CanSeeRawDataTab"); } }
        public bool CanSeeRecorderTab { get { return Feature("CanSeeRecorderTab"); } }
        public bool CanSeeResultFlaggingTab { get { return Feature("CanSeeResultFlaggingTab"); } }
        public bool CanSeeAssayPropertiesTab { get { return Feature("CanSeeAssayPropertiesTab"); } }
    }

    public class CUIFWFeatures : FeatureClient
    {
        public bool CanApproveWFL { get { return Feature("CanApproveWFL"); } }
        public bool CanRejectWFL { get { return Feature("CanRejectWFL"); } }
        public bool CanRevokeWFL { get { return Feature("CanRevokeWFL"); } }
    }

    public class CInstrumentFeatures : FeatureClient
    {
        public bool CanSeeDiagnosticsTab { get { return Feature("CanSeeDiagnosticsTab"); } }
        public bool CanUserRunWithOutLicense { get { return Feature("CanUserRunWithOutLicense"); } }
        public bool CanUserStartRun { get { return Feature("CanUserStartRun"); } }
        public bool CanRunDataFile { get { return Feature("CanRunDataFile"); } }
        public bool CanUserRunOnAnyInstrument { get { return Feature("CanUserRunOnAnyInstrument"); } }
    }

    public class CValidDiagFeatures : FeatureClient
    {
        public bool CanStartValidationRun { get { return Feature("CanStartValidationRun"); } }
        public bool IgnoreModuleLicenses { get { return Feature("IgnoreModuleLicenses"); } }
        public bool OverrideInstrumentValidation { get { return Feature("OverrideInstrumentValidation"); } }
    }
}
