// Stand-in for the data container's enumerations (.NET view, namespace ...DataContainer.DCEnum, and the
// PeakType flags). Only the members that the project's code names, plus each enumeration's neutral value.
namespace Agilent.Bioanalyzer.DataContainer.DCEnum
{
    public enum ChannelIdConstant
    {
        Channel1 = 1,
        Channel2 = 2,
        ChannelPC = 10,
        reTransformation = 100,
        reGlobal = 101,
    }

    public enum DescriptionConstant
    {
        itDATA_STATUS_NONE = 0,
        itDATA_STATUS_ACQUIRING = 1,
        itDATA_STATUS_ABORTED = 2,
    }

    public enum SeverityConstant
    {
        Severity_Info = 0,
        Severity_Warning = 1,
        Severity_Error = 2,
    }

    public enum LadderOriginConstant
    {
        ladderOrigin_MeasuredLadder = 0,
        ladderOrigin_InterpolateLadder = 1,
        ladderOrigin_MeasuredLadder_IfAvailable = 2,
    }

    public enum SampleCategoryConstant
    {
        SampleCategory_Sample = 0,
        SampleCategory_Ladder = 1,
    }

    public enum UnitX
    {
        Seconds = 0,
    }

    public enum UnitY
    {
        FluorescenceUnits = 0,
    }

    public enum FragmentTypeConstant
    {
        frg_None = 0,
        frg_RRNA28,
        frg_RRNA18,
        frg_RRNA28h,
        frg_RRNA18h,
        frg_RRNAil,
        frg_RRNAiu,
        LowerMarker,
        UpperMarker,
        Region5S,
        Region16S,
        Region18S,
        Region23S,
        Region25S,
        Region26S,
        Region28S,
    }

    public enum StandardCurveFitConstant
    {
        damscPointToPoint = 0,
        damscLogLinear = 1,
    }

    /// <summary>Major part of a version, shown by its letter.</summary>
    public enum MajorConstant
    {
        A = 1,
        B = 2,
        C = 3,
    }
}

namespace Agilent.Bioanalyzer.DataContainer
{
    /// <summary>Kinds of a peak, as bits.</summary>
    [System.Flags]
    public enum PeakType
    {
        AnyPeak = 0,
        SystemPeak = 1,
        SizingPeak = 2,
        Ladder = 4,
        Peak_is_interpolated = 8,
        ManualLowerMarker = 16,
        CalculatedLowerMarker = 32,
        ManualUpperMarker = 64,
        CalculatedUpperMarker = 128,
    }
}
