namespace Agilent.Bioanalyzer.Analysis.Transformations
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// What the host does after a transformation: go on with the next one.
    /// </summary>
    public enum DTAction
    {
        DTLoop
    }

    /// <summary>
    /// What a transformation hands back: its results are delivered in the chip set.
    /// </summary>
    public enum DTResult
    {
        DTDeliver
    }

    /// <summary>
    /// The interface through which the assay's analysis runs a transformation on a chip set.
    /// </summary>
    [ComVisible(true)]
    public interface ITransformDisp
    {
        void DoTransform(ref object chipset, ref DTAction action, ref DTResult result, ref string errorMessage);
    }

    /// <summary>
    /// A transformation that can also measure one value of its result while the host measures.
    /// </summary>
    [ComVisible(true)]
    public interface IProvideResultMeasure2
    {
        float GetMeasure(ref object dispatch);

        void StartMeasure();

        void EndMeasure();
    }
}
