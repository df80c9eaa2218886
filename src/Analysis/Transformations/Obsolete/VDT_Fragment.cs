/*
 * A COM class that forwards every call to a VDT_FragmentNET instance it creates in DoTransform.
 */
namespace Agilent.Bioanalyzer.Analysis.Transformations.Obsolete
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// COM-visible transformation object "VDT_Fragment" that delegates to <c>VDT_FragmentNET</c>.
    /// </summary>
    [ComVisible(true)]
    [ProgId("VDT_Fragment")]
    [Guid("77CA244B-82E6-4AA6-93CC-4C5CC4A05FF9")]
    public sealed class VDT_Fragment : BaseTransformation, ITransformDisp, IProvideResultMeasure2
    {
        #region PrivateMemebers
        /// <summary>
        /// Assigned only in DoTransform, so GetMeasure, StartMeasure and EndMeasure must come after
        /// a DoTransform call; each DoTransform replaces the earlier instance.
        /// </summary>
        private VDT_FragmentNET fragmentAnalysis;
        #endregion PrivateMemebers

        /// <summary>
        /// The base DoTransform is not called here; all of the work, including filling
        /// errorMessage, is left to the new VDT_FragmentNET.
        /// </summary>
        public override void DoTransform(ref object chipset, ref DTAction action, ref DTResult result, ref string errorMessage)
        {
            this.fragmentAnalysis = new VDT_FragmentNET();
            this.fragmentAnalysis.DoTransform(ref chipset, ref action, ref result, ref errorMessage);
        }

        public float GetMeasure(ref object dispatch)
        {
            return this.fragmentAnalysis.GetMeasure(ref dispatch);
        }

        public void StartMeasure()
        {
            this.fragmentAnalysis.StartMeasure();
        }

        public void EndMeasure()
        {
            this.fragmentAnalysis.EndMeasure();
        }
    }
}
