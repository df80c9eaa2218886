/*
 * Wraps a data-container fragment as an analysis Fragment, passing most properties straight
 * through and converting start and end times between the raw and aligned time scales with an
 * Alignment. The wrapped object is either the caller's fragment, so that writes go back into it,
 * or a detached snapshot built by DataContainerFragmentMolecular, so that the source stays
 * untouched. The useAlignedTimes flag records which scale the stored times use. The Raw and
 * Aligned accessors choose Align, Unalign or no conversion from it, while StartTime and EndTime
 * return the stored value as it is. CopyToResults is the one value kept locally.
 */
using System;
using Agilent.Bioanalyzer.DataContainer;
using Agilent.Bioanalyzer.DataContainer.DCEnum;

namespace Agilent.Bioanalyzer.Analysis.Fragments
{
    public class DataContainerFragment : Fragment
    {
        /// <summary>
        /// True when the wrapped fragment already holds aligned times. It is fixed at construction,
        /// so every time accessor assumes the same scale for the whole life of the object.
        /// </summary>
        private readonly bool useAlignedTimes;
        private readonly Alignment alignment;
        private readonly Agilent.Bioanalyzer.DataContainer.IFragment fragment;
        /// <summary>
        /// Kept here rather than in the wrapped fragment, so it is neither copied from the source
        /// nor written back to it, and it starts as true.
        /// </summary>
        private bool copyToResults = true;

        public DataContainerFragment(
            Agilent.Bioanalyzer.DataContainer.IFragment fragment, Alignment alignment, bool useAlignedTimes, bool useCopy)
        {
            if (fragment == null)
            {
                throw new ArgumentNullException("fragment");
            }

            if (alignment == null)
            {
                throw new ArgumentNullException("alignment");
            }

            this.useAlignedTimes = useAlignedTimes;
            this.alignment = alignment;
            // With useCopy, the setters below change only the snapshot. Without it, they write
            // through to the caller's fragment, and any other holder of that object sees the
            // change.
            this.fragment = useCopy ? new DataContainerFragmentMolecular(fragment) : fragment;
        }

        /// <summary>
        /// Returns the stored value in whichever scale useAlignedTimes names, with no conversion.
        /// Use RawStartTime or AlignedStartTime when a particular scale is required.
        /// </summary>
        public override float StartTime
        {
            get { return fragment.StartTime; }
            set { fragment.StartTime = value; }
        }

        public override float EndTime
        {
            get { return fragment.EndTime; }
            set { fragment.EndTime = value; }
        }

        public override float RawStartTime
        {
            get
            {
                var start = fragment.StartTime;
                // When stored times are aligned, Unalign maps them back to raw. When they are raw,
                // the value is returned unchanged, so a stored 42.0 comes back as 42.0.
                return useAlignedTimes ? alignment.Unalign(start) : start;
            }
            // The setter converts in the opposite direction to the getter, so the stored value
            // always stays on the scale that useAlignedTimes names.
            set { fragment.StartTime = useAlignedTimes ? alignment.Align(value) : value; }
        }

        public override float RawEndTime
        {
            get
            {
                var end = fragment.EndTime;
                return useAlignedTimes ? alignment.Unalign(end) : end;
            }
            set { fragment.EndTime = useAlignedTimes ? alignment.Align(value) : value; }
        }

        public override float AlignedStartTime
        {
            get
            {
                var start = fragment.StartTime;
                // Mirror of the raw getter: an already aligned value is returned as it is, and a
                // raw one is passed through Align.
                return useAlignedTimes ? start : alignment.Align(start);
            }
            set { fragment.StartTime = useAlignedTimes ? value : alignment.Unalign(value); }
        }

        public override float AlignedEndTime
        {
            get
            {
                var end = fragment.EndTime;
                return useAlignedTimes ? end : alignment.Align(end);
            }
            set { fragment.EndTime = useAlignedTimes ? value : alignment.Unalign(value); }
        }

        /// <summary>
        /// The peak time is passed through with no alignment conversion, unlike the start and end
        /// times.
        /// </summary>
        public override float PeakTime
        {
            get { return fragment.FragmentPeakTime; }
            set { fragment.FragmentPeakTime = value; }
        }

        /// <summary>
        /// StartSize, EndSize and Number are declared without override, so calls made through a
        /// Fragment-typed reference do not reach these members.
        /// </summary>
        public int StartSize
        {
            get { return fragment.StartSize; }
            set { fragment.StartSize = value; }
        }

        public int EndSize
        {
            get { return fragment.EndSize; }
            set { fragment.EndSize = value; }
        }

        public override float Area
        {
            get { return fragment.Area; }
            set { fragment.Area = value; }
        }

        public override string Name
        {
            get { return fragment.Name; }
            set { fragment.Name = value; }
        }

        public int Number
        {
            get { return fragment.Number; }
            set { fragment.Number = value; }
        }

        public override int Color
        {
            get { return fragment.Color; }
            set { fragment.Color = value; }
        }

        public override float PercentTotal
        {
            get { return fragment.PercentTotal; }
            set { fragment.PercentTotal = value; }
        }

        /// <summary>
        /// Reads and writes the local field, not the wrapped fragment.
        /// </summary>
        public override bool CopyToResults
        {
            get { return copyToResults; }
            set { copyToResults = value; }
        }

        public override FragmentTypeConstant FragmentType
        {
            get { return fragment.FragmentType; }
            set { fragment.FragmentType = value; }
        }
    }

    /// <summary>
    /// A detached snapshot of an IFragment. The constructor copies each interface value once into
    /// auto-properties, so later changes to either object do not show up in the other. Succeeded is
    /// copied even though DataContainerFragment exposes no property for it.
    /// </summary>
    public class DataContainerFragmentMolecular : Agilent.Bioanalyzer.DataContainer.IFragment
    {
        public DataContainerFragmentMolecular(Agilent.Bioanalyzer.DataContainer.IFragment fragmentMolecular)
        {
            if (fragmentMolecular == null)
            {
                throw new ArgumentNullException("fragmentMolecular");
            }

            StartTime = fragmentMolecular.StartTime;
            EndTime = fragmentMolecular.EndTime;
            FragmentPeakTime = fragmentMolecular.FragmentPeakTime;
            StartSize = fragmentMolecular.StartSize;
            EndSize = fragmentMolecular.EndSize;
            Area = fragmentMolecular.Area;
            Name = fragmentMolecular.Name;
            Number = fragmentMolecular.Number;
            Color = fragmentMolecular.Color;
            PercentTotal = fragmentMolecular.PercentTotal;
            FragmentType = fragmentMolecular.FragmentType;
            Succeeded = fragmentMolecular.Succeeded;
        }

        public float Area { get; set; }

        public int Color { get; set; }

        public int EndSize { get; set; }

        public float EndTime { get; set; }

        public float FragmentPeakTime { get; set; }

        public FragmentTypeConstant FragmentType { get; set; }

        public string Name { get; set; }

        public int Number { get; set; }

        public float PercentTotal { get; set; }

        public int StartSize { get; set; }

        public float StartTime { get; set; }

        public bool Succeeded { get; set; }
    }
}
