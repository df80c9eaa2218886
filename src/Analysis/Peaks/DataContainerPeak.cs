using System;
using Agilent.Bioanalyzer.Analysis.Types;
using Agilent.Bioanalyzer.DataContainer;
using PeakType = Agilent.Bioanalyzer.DataContainer.PeakType;

namespace Agilent.Bioanalyzer.Analysis.Peaks {
    /// <summary>
    /// Adapter class for using peaks from data container with the new analysis.
    /// </summary>
    /// <remarks>
    /// This is a workaround for the incompatible DataContainer.DAPeakListEntry and DataContainer.PeakMolecular
    /// 
    /// DataContainer.DAPeakListEntry:
    ///  - only keeps start/end and migration(retention) time, timecorrection is not stored and aligned is not consituted (gets output dependend)
    ///  - size(kb), concentration, %of total, molecular weight resolution and size resolution are output dependend
    /// </remarks>
    public class DataContainerPeak : Peak, ISizeablePeak {
        private readonly PeakMolecular peak; // this is a wrapper for DataContainer.PeakMolecular

        /// <summary>
        /// Creates an instance from an existing instance of DataContainer.PeakMolecular.
        /// </summary>
        /// <param name="peak">An existing instance of PeakMolecular.</param>
        /// <param name="useTimeCorrection">Defines f time correction should be used for properties from the underlying PeakMolecular.</param>
        /// <param name="useAlignedTime">Defines if aligned or raw time should be used for properties from the underlying PeakMolecular.</param>
        public DataContainerPeak(PeakMolecular peak, bool useTimeCorrection, bool useAlignedTime) {
            // A null peak is rejected here, so every property below can use the wrapped peak
            // without checking.
            if(peak == null) {
                throw new AnalysisException("peak");
            }
            // The adapter shares the PeakMolecular, so the setters change the data container's own
            // peak.
            this.peak = peak;
            UseTimeCorrection = useTimeCorrection;
            UseAlignedTime = useAlignedTime;
        }

        /// <summary>
        /// Corresponding to EndTime, but with aligned time mode forced on.
        /// </summary>
        public Single AlignedEndTime {
            get { return peak.AlignedEndTime; }
            set { peak.AlignedEndTime = value; }
        }

        /// <summary>
        /// Corresponding to StartTime, but with aligned time mode forced on.
        /// </summary>
        public Single AlignedStartTime {
            get { return peak.AlignedStartTime; }
            set { peak.AlignedStartTime = value; }
        }

        /// <summary>
        /// Corresponding to Time, but with aligned time mode forced on.
        /// </summary>
        public Single AlignedTime {
            get { return peak.AlignedMigrationTime; }
            set { peak.AlignedMigrationTime = value; }
        }

        /// <summary>
        /// Gets area depending on the UseTimeCorrection switch.
        /// </summary>
        public override Single Area {
            get { 
                // Changing UseTimeCorrection after construction changes what Area reports, and
                // with it TotalArea of any collection holding this peak.
                return UseTimeCorrection ? TimeCorrectedArea : NotTimeCorrectedArea;
            }
        }

        /// <summary>
        /// Gets or sets the peak concentration.
        /// </summary>
        public Single Concentration {
            get { return peak.Concentration; }
            set { peak.Concentration = value; }
        }

        /// <summary>
        /// Gets the peaks end time depending on the UseAlignedTime switch.
        /// </summary>
        public override Single EndTime {
            get {
                return UseAlignedTime ? AlignedEndTime : RawEndTime;
            }
            // With UseAlignedTime off the assignment is silently dropped, because the raw times
            // have no setter. StartTime and Time behave the same way.
            set {
                if(UseAlignedTime) {
                    AlignedEndTime = value;
                }
            }
        }

        /// <summary>
        /// Gets or sets the peak fragment size.
        /// </summary>
        public Single FragmentSize {
            get { return peak.FragmentSize; }
            set { peak.FragmentSize = value; }
        }

        /// <summary>
        /// Gets the peak height relative to the baseline peak.
        /// </summary>
        public override Single Height {
            get { return peak.Height; }
        }

        /// <summary>
        /// Gets the peak ID.
        /// </summary>
        public int Id {
            get { return peak.PeakId; }
        }

        /// <summary>
        /// Gets or sets the peak molecular weight resolution.
        /// </summary>
        public Single MolecularWeightResolution {
            get { return peak.MolecularWeightResolution; }
            set { peak.MolecularWeightResolution = value; }
        }

        /// <summary>
        /// Gets the peaks area without using time correction.
        /// </summary>
        public Single NotTimeCorrectedArea {
            get { return peak.Area; }
        }

        /// <summary>
        /// Gets the peak observations such as 'CoMigrating'
        /// </summary>
        public String Observation {
            get { return peak.Observations; }
        }
        /// <summary>
        /// Specification of peak type in an int value.
        /// </summary>
        public override PeakType PeakType {
            get { return peak.PeakType; }
        }

        /// <summary>
        /// Gets or sets the peak percent of the total
        /// </summary>
        public Single PercentOfTotal {
            get { return peak.PercentTotal; }
            set { peak.PercentTotal = value; }
        }

        /// <summary>
        /// Gets the unaligned end time of the peak.
        /// </summary>
        public Single RawEndTime {
            get { return peak.EndTime; }
        }

        /// <summary>
        /// Gets the unaligned start time of the peak.
        /// </summary>
        public Single RawStartTime {
            get { return peak.StartTime; }
        }

        /// <summary>
        /// Retention time of the summit of the peak in unaligned time.
        /// </summary>
        public Single RawTime {
            get { return peak.MigrationTime; }
        }

        /// <summary>
        /// Gets the "height" from 0 based on the peaks height and peak time adjusted baseline.
        /// </summary>
        public Single SignalHeight {
            // Height is measured from the baseline, so adding PeakBaseline gives the absolute
            // level. Example: a height of 10 on a baseline of 2 yields 12.
            get { return peak.Height + peak.PeakBaseline; }
        }

        /// <summary>
        /// Gets the signal to noise ratio of the peak
        /// </summary>
        public Single SignalToNoiseRatio {
            get { return peak.SignalToNoiseRatio; }
        }

        /// <summary>
        /// Gets or sets the peak size resolution.
        /// </summary>
        public Single SizeResolution {
            get { return peak.SizeResolution; }
            set { peak.SizeResolution = value; }
        }

        /// <summary>
        /// Gets the peaks start time depending on the UseAlignedTime switch.
        /// </summary>
        public override Single StartTime {
            get {
                return UseAlignedTime ? AlignedStartTime : RawStartTime;
            }
            set {
                if (UseAlignedTime) {
                    AlignedStartTime = value;
                }
            }
        }

        /// <summary>
        /// Gets the peaks migration time depending on the UseAlignedTime switch.
        /// </summary>
        public override Single Time {
            get {
                // Switching UseAlignedTime changes the value returned here. A SortedPeakCollection
                // is indexed by this time, so switch it only while the peak is outside one.
                return (UseAlignedTime) ? AlignedTime : RawTime;
            }
            set {
                if(UseAlignedTime) {
                    AlignedTime = value;
                }
            }
        }

        /// <summary>
        /// Gets the time corrected peaks area.
        /// </summary>
        public Single TimeCorrectedArea {
            get { return peak.TimeCorrectedArea; }
        }

        /// <summary>
        /// Defines wether to use aligned time (TRUEs) or raw time (FALSE) for peaks core parameters (start, end, time (retention/migration)).
        /// </summary>
        public bool UseAlignedTime { get; set; }

        /// <summary>
        /// Defines wether to time corrected (TRUE) or no-corrected area (FALSE) for the peaks area.
        /// </summary>
        public bool UseTimeCorrection { get; set; }

        /// <summary>
        /// Gets or sets the peak width.
        /// </summary>
        public override Single Width {
            get { return peak.PeakWidth; }
            set { peak.PeakWidth = value; }
        }

        /// <summary>
        /// Gets or sets the peak size (=FragmentSize).
        /// </summary>
        public Single Size {
            // Size and FragmentSize read and write the same underlying value.
            get { return peak.FragmentSize; }
            set { peak.FragmentSize = value; }
        }

        /// <summary>
        /// Creates an instance of type PeakType from an UINT32 as a native data container type.
        /// </summary>
        /// <param name="type">The integer to be converted to a PeakType.</param>
        public static PeakType PeakTypeFromInt(int type) {
            // Enum.Parse accepts any numeric string, so an integer that names no PeakType member
            // comes back as an unnamed value instead of throwing. The invariant provider keeps the
            // sign and digits independent of culture.
            return (PeakType)Enum.Parse(typeof(PeakType), type.ToString(Helper.InvariantProvider));
        }

        /// <summary>
        /// For checking, if the peak is of the specified type or types, comparing the PeakType property with the provided parameter.
        /// </summary>
        /// <param name="type">Peak type(s) to be looked for.</param>
        /// <returns>TRUE if this peak matches the provided type, otherwise FALSE.</returns>
        public override bool IsType(PeakType type) {
            // This uses the same flag rule as DAPeak: AnyPeak matches everything, and otherwise
            // any shared bit counts.
            return type == PeakType.AnyPeak || ((PeakType & type) > 0);
        }
    }
}
