// Stand-in for the chip picture control's chip type enumeration (ChipControl.ChipType), which the Instrument
// context computes from a chip set's type, class and subclass.
namespace ChipControl
{
    public enum ChipType
    {
        ReservedType = 0,
        CHIPTYPE_MOLECULAR, CHIPTYPE_CELLULAR, CHIPTYPE_DNA, CHIPTYPE_RNA, CHIPTYPE_PROTEIN, CHIPTYPE_MICRORNA,
        CHIPTYPE_RNA_pCHIP, CHIPTYPE_DNA_pCHIP_INVALIDATED, CHIPTYPE_INSTR_DIAG, CHIPTYPE_DIVERSILAB, CHIPTYPE_GLYCAN,
        CHIPCTRL_LIPID_CHIP, CT_ACCQTOF, CT_ACCQTOFLC, CT_ANALOG_TAP_VALVE, CT_CAPCON_DMFIA, CT_DMFIA, CT_ICTOF,
        CT_LC_DMFIA_GEN1, CT_LC_TAP_VALVE, CT_TOFLC, CT_TOFLCPRECOL, CT_XDR1_ONLY,
    }
}
