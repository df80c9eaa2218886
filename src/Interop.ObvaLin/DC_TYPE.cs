namespace Interop.ObvaLin
{
    using System.Runtime.InteropServices;

    // Enum DC_TYPE
    [Guid("972A6EBB-E2EF-4E3C-910B-DD1B857D6811")]
    public enum DC_TYPE
    {
        /// <summary>
        /// These values cross into COM as plain ints, so the numbers must stay fixed.
        /// </summary>
        DC_TYPE_VESPUCCI_DC = 0,
        DC_TYPE_DIAGNOSE_DC = 1,
        DC_TYPE_SYSTEM_DC = 2,
        DC_TYPE_UIINFO_DC = 3,
        /// <summary>A container of the caller's own process, kept apart from the four above.</summary>
        DC_TYPE_LOCAL = 4,
        /// <summary>The caller does not say which kind the container is.</summary>
        DC_TYPE_UNKNOWN = -1,
    }
}
