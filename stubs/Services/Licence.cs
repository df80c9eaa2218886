// Stand-ins for the licence server's client (Interop.AgtLicenseAccess) and its event listener
// (Interop.AgtEDSListener). A licence stand-in always refuses: no module is licensed, none is listed,
// and the listener never reports a licence added.
using System.Runtime.InteropServices;

namespace Interop.AgtLicenseAccess
{
    /// <summary>A licensed module as the licence server lists it.</summary>
    public class ModuleType
    {
        public string Name { get; set; }
        public string Key { get; set; }
    }

    public interface _CProductId
    {
        bool IsSoftwareModuleLicensed();
        bool IsMolecularModuleLicensed();
        bool IsCellModuleLicensed();
        ModuleType[] GetModuleInfos();
    }

    [ComImport, Guid("6A1C3E51-2F4B-4C0D-9E61-0B7E0C2A6D11"), CoClass(typeof(CProductIdClass))]
    public interface CProductId : _CProductId
    {
    }

    /// <summary>Asks the licence server; there is none here, so every module is refused.</summary>
    public class CProductIdClass : CProductId
    {
        public bool IsSoftwareModuleLicensed() { return false; }
        public bool IsMolecularModuleLicensed() { return false; }
        public bool IsCellModuleLicensed() { return false; }
        public ModuleType[] GetModuleInfos() { return new ModuleType[0]; }
    }
}

namespace Interop.AgtEDSListener
{
    public delegate void EDSStoppingEventHandler();
    public delegate void LicenseChangedEventHandler(object varModuleName);

    /// <summary>Listens for licence server events; with no licence server nothing is ever added.</summary>
    public class clsEDSListener
    {
        public event EDSStoppingEventHandler EDSStopping;
        public event LicenseChangedEventHandler LicenseAdded;
        public event LicenseChangedEventHandler LicenseDeleted;
    }
}

namespace Interop.AgtDialogManager
{
    /// <summary>The instrument dialogs' manager, handed between the contexts with the online instruments.</summary>
    public interface IAgtDialogManager
    {
        void ActivePort(int port);
    }
}

namespace Interop.AgtDialogMgr
{
    public class CDialogManager : Interop.AgtDialogManager.IAgtDialogManager
    {
        // The port whose instrument the dialogs address; 0 before any is chosen.
        private int currentPort;

        public void ActivePort(int port)
        {
            currentPort = port;
        }
    }
}

namespace Interop.AgtSaveResultsDB
{
    public enum eventTypes
    {
        eventTypeAudit = 1,
    }

    public enum eventSources
    {
        eventGeneric = 2,
    }
}
