namespace Agilent.Bioanalyzer.Analysis.Transformations.Obsolete
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// The <c>VDT_RIN</c> class provides ComVisible methods exposed such that COM clients can invoke transformations.
    /// Currently the VDT_RIN calls the VDT_RINNET class for consistency, its methods could be moved to the VDT_RIN
    /// class and not call the internal class.
    /// </summary>
    [ComVisible(true)]
    [Guid("06CDC201-2BA2-4DA3-9FF6-FA12ABBB03D6")]
    [ProgId("VDT_RIN")]
    public sealed class VDT_RIN : BaseTransformation, ITransformDisp
    {
        #region Public Methods and Operators
        public override void DoTransform(ref object chipset, ref DTAction action, ref DTResult result, ref string errorMessage)
        {
            // This wrapper's own BaseTransformation state is never filled; only the delegate's
            // state is.
            var rin = new VDT_RINNET();
            rin.DoTransform(ref chipset, ref action, ref result, ref errorMessage);
        }
        #endregion
    }
}
