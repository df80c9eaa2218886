/*
 * A second COM registration, under its own ProgId and Guid, that forwards to VDT_FragmentNET
 * exactly as VDT_Fragment does.
 */
namespace Agilent.Bioanalyzer.Analysis.Transformations.Obsolete
{
    using System.Runtime.InteropServices;

    [ComVisible(true)]
    [ProgId("VDT_Fragment2")]
    [Guid("E2D1B16E-D603-4CFC-B98F-4B630B99F78B")]
    public sealed class VDT_Fragment2 : BaseTransformation, ITransformDisp, IProvideResultMeasure2
    {
        #region PrivateMemebers
        /// <summary>
        /// Null until DoTransform runs, and the three measure methods depend on it.
        /// </summary>
        private VDT_FragmentNET fragmentAnalysis;
        #endregion PrivateMemebers

        /// <summary>
        /// A new instance is created per call, so later measures refer only to the latest
        /// transform.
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
