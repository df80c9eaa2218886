namespace Agilent.Bioanalyzer.Analysis.Transformations.Obsolete
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// The <c>VDT_StandardCurve</c> class provides ComVisible methods exposed such that COM clients can invoke transformations.
    /// Currently the VDT_StandardCurve calls the VDT_StandardCurveNET class for consistency, its methods could be moved
    /// to the VDT_StandardCurve class and not call the internal class.
    /// </summary>
    [ComVisible(true)]
    [Guid("1604EB1F-53DE-4110-BB62-A0612EB89D0F")]
    [ProgId("VDT_StandardCurve")]
    public sealed class VDT_StandardCurve : BaseTransformation, ITransformDisp
    {
        #region ITransformDisp Members
        public override void DoTransform(ref object chipset, ref DTAction action, ref DTResult result, ref string errorMessage)
        {
            // A fresh delegate is used for each call, so no state carries over between runs.
            var standardCurve = new VDT_StandardCurveNET();
            standardCurve.DoTransform(ref chipset, ref action, ref result, ref errorMessage);
        }
        #endregion
    }
}
