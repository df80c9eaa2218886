// Stand-in for the application's environment (licences, name, printers) and for the licence server's COM
// wrapper (Interop.agtlicensewrapper). There is no licence server: the wrapper refuses every feature, always.
using System;

namespace Interop.agtlicensewrapper
{
    public class AgtLicenseWrapperClass
    {
        public bool IsLicensed(string feature)
        {
            return false;
        }
    }
}

namespace Agilent.Bioanalyzer.SystemSecurity
{
    public class ExpertEnvironment
    {
        public bool SecurityPackIsLicensed
        {
            get { return new Interop.agtlicensewrapper.AgtLicenseWrapperClass().IsLicensed("Security Pack"); }
        }

        // The application's display name, as the launcher's messages show it.
        public string Name
        {
            get { return "Expert"; }
        }

        // Printer rights belong to the Windows print spooler; there is none here, so there is nothing to grant.
        public static void EnablePrinters(string account)
        {
        }
    }
}
