// Stand-in for the chip picture control's chip type enumeration (ChipControl.ChipType), which the Instrument
// context computes from a chip set's type, class and subclass.
namespace ChipControl
{
    public enum ChipType
    {
        ReservedType = 0,
        CHIPTYPE_MOLECULAR, CHIPTYPE_CELLULAR, CHIPTYPE_DNA, CHIPTYPE_RNA, CHIPTYPE_PROTEIN, CHIPTYPE_MICRORNA,
        CHIPTYPE_RNA_pCHIP, CHIPTYPE_DNA_pCHIP_INVALIDATED, CHIPTYPE_INSTR_DIAG, CHIPTYPE_DIVERSILAB, CHIPTYPE_GLYCAN,
        CHIPCTRL_LIPID_CHIP,
        // The names the tree's image keys are chosen by, each the chip type of its image (one thing, two names).
        CT_DMFIA = CHIPTYPE_CELLULAR, CT_ACCQTOF = CHIPTYPE_RNA, CT_TOFLC = CHIPTYPE_RNA, CT_ICTOF = CHIPTYPE_RNA,
        CT_TOFLCPRECOL = CHIPTYPE_RNA, CT_ACCQTOFLC = CHIPTYPE_PROTEIN, CT_LC_DMFIA_GEN1 = CHIPTYPE_PROTEIN,
        CT_LC_TAP_VALVE = CHIPTYPE_DIVERSILAB, CT_ANALOG_TAP_VALVE = CHIPCTRL_LIPID_CHIP, CT_XDR1_ONLY = CHIPTYPE_DNA,
        CT_CAPCON_DMFIA = CHIPTYPE_DNA,
    }
}
