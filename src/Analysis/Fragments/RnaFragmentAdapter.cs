/*
 * Wraps a new RNAFragment so it can be used as a Fragment and as an IRNAFragment. The lowercase
 * properties read and write the wrapped object's fields, and the Fragment overrides route through
 * them. Whether stored start and end times are aligned or raw is fixed at construction by
 * useAlignedTimes. The Raw and Aligned properties convert through the given Alignment, so either
 * form can be read or written. Area, PercentTotal, CopyToResults and FragmentType are
 * auto-properties held on the adapter itself, not on the wrapped object.
 */
using System;
using Agilent.Bioanalyzer.DataContainer.DCEnum;
using BplDataContainer;

namespace Agilent.Bioanalyzer.Analysis.Fragments
{
    public class RnaFragmentAdapter : Fragment, IRNAFragment
    {
        /// <summary>
        /// True when startTime and endTime hold aligned times; this decides which of the Raw and
        /// Aligned accessors convert and which pass through.
        /// </summary>
        private readonly bool useAlignedTimes;
        private readonly Alignment alignment;
        private readonly RNAFragment rnaFragment;

        /// <summary>
        /// alignment is required even when useAlignedTimes is false, because AlignedStartTime and
        /// AlignedEndTime then convert through it.
        /// </summary>
        public RnaFragmentAdapter(Alignment alignment, bool useAlignedTimes)
        {
            if (alignment == null) throw new ArgumentNullException("alignment");
            rnaFragment = new RNAFragment();
            this.useAlignedTimes = useAlignedTimes;
            this.alignment = alignment;
        }

        public float startTime
        {
            get { return rnaFragment.startTime; }
            set { rnaFragment.startTime = value; }
        }

        public float endTime
        {
            get { return rnaFragment.endTime; }
            set { rnaFragment.endTime = value; }
        }

        public float peakTime
        {
            get { return rnaFragment.peakTime; }
            set { rnaFragment.peakTime = value; }
        }

        public bool found
        {
            get { return rnaFragment.found; }
            set { rnaFragment.found = value; }
        }

        public float height
        {
            get { return rnaFragment.height; }
            set { rnaFragment.height = value; }
        }

        public int color
        {
            get { return rnaFragment.color; }
            set { rnaFragment.color = value; }
        }

        public string name
        {
            get { return rnaFragment.name; }
            set { rnaFragment.name = value; }
        }

        public int number
        {
            get { return rnaFragment.number; }
            set { rnaFragment.number = value; }
        }

        public float estTime
        {
            get { return rnaFragment.estTime; }
            set { rnaFragment.estTime = value; }
        }

        public override float StartTime
        {
            get { return startTime; }
            set { startTime = value; }
        }

        public override float EndTime
        {
            get { return endTime; }
            set { endTime = value; }
        }

        /// <summary>
        /// Example with Scale 2 and Bias 1 and aligned storage: a stored start of 21 reads as (21 -
        /// 1) / 2 = 10, and setting 10 stores 10 * 2 + 1 = 21.
        /// </summary>
        public override float RawStartTime
        {
            get { return useAlignedTimes ? alignment.Unalign(StartTime) : StartTime; }
            set { StartTime = useAlignedTimes ? alignment.Align(value) : value; }
        }

        public override float RawEndTime
        {
            get { return useAlignedTimes ? alignment.Unalign(EndTime) : EndTime; }
            set { EndTime = useAlignedTimes  ? alignment.Align(value) : value; }
        }

        /// <summary>
        /// This mirrors the raw accessors: with raw storage the getter aligns and the setter
        /// unaligns, so a write followed by a read returns the value up to float rounding.
        /// </summary>
        public override float AlignedStartTime
        {
            get { return useAlignedTimes ? StartTime : alignment.Align(StartTime); }
            set { StartTime = useAlignedTimes ? value : alignment.Unalign(value); }
        }

        public override float AlignedEndTime
        {
            get { return useAlignedTimes ? EndTime : alignment.Align(EndTime); }
            set { EndTime = useAlignedTimes ? value : alignment.Unalign(value); }
        }

        public override float PeakTime
        {
            get { return peakTime; }
            set { peakTime = value; }
        }

        public override float Area { get; set; }

        public override string Name
        {
            get { return name; }
            set { name = value; }
        }

        public override int Color
        {
            get { return color; }
            set { color = value; }
        }

        public override float PercentTotal { get; set; }

        /// <summary>
        /// The explicit interface members forward to the public color and number properties, so
        /// both views share the wrapped fields.
        /// </summary>
        int IRNAFragment.color
        {
            get { return color; }
            set { color = value; }
        }

        int IRNAFragment.number
        {
            get { return number; }
            set { number = value; }
        }

        public override bool CopyToResults { get; set; }
        public override FragmentTypeConstant FragmentType { get; set; }
    }
}
