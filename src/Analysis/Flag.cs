namespace Agilent.Bioanalyzer.Analysis
{
    /// <summary>
    /// Class defined for passing commonsense flags reporting back  errant analysis information.
    /// This way programmers can just add additional codes for their specific needs
    /// </summary>
    public class Flag
    {
        
        /// <summary>
        /// Flag class constructed with the default code
        /// </summary>
        /// <param name="description">Description of failure mode</param>
        public Flag(string description)
        {
            // Codes from 4000 up are grouped by hundreds: 41xx marker and ladder, 42xx HDL, DQN
            // and deconvolution, 43xx noise, 44xx LDL, 45xx RIN, 46xx piecewise alignment.
            Code = DefaultCode;
            Description = description;
        }
        
        /// <summary>
        /// Flag class constructor where code and Description are specified.
        /// </summary>
        public Flag(int code, string description)
        {
            Code = code;
            Description = description;
        }

        /// <summary>
        /// Error Code returned
        /// </summary>
        public int Code{ get; private set; }

        /// <summary>
        /// Description of the flag
        /// </summary>
        public string Description{ get; private set; }

        /// <summary>
        /// Generic error
        /// </summary>
        public static readonly Flag Default = new Flag(DefaultCode, "Generic error code");
        /// <summary>
        /// The code of Default, also given to a flag constructed from a description only.
        /// </summary>
        public const int DefaultCode = 4000;

        // marker detection errors

        /// <summary>
        /// No upper marker found
        /// </summary>
        public static readonly Flag NoUpperMarker = new Flag(4101, "No upper marker found");
        /// <summary>
        /// No lower marker found
        /// </summary>
        public static readonly Flag NoLowerMarker = new Flag(4102, "No lower marker found");

        /// <summary>
        /// Not all expected surrounding ladders found. we need 2 ladders with same peak count as the active sample is trying to figure out which ladders to compare to.
        /// Maybe not yet acquired?
        /// </summary>
        public static readonly Flag ExpectedSurroundingLaddersNotFound = new Flag(4104, "Not all expected surrounding ladders found. Maybe not yet acquired?");
        /// <summary>
        /// Unexpected result in finding surrounding ladders: Right ladder index < left ladder index!
        /// </summary>
        public static readonly Flag SurroundingLaddersIndexMismatch1 = new Flag(4105, "Unexpected result in finding surrounding ladders: Right ladder index < left ladder index!");

        /// <summary>
        /// Unexpected result in finding surrounding ladders: Active sample index < left ladder index!
        /// </summary>
        public static readonly Flag SurroundingLaddersIndexMismatch2 = new Flag(4106, "Unexpected result in finding surrounding ladders: Active sample index < left ladder index!");

        /// <summary>
        /// Issue with ladder peak detection
        /// </summary>
        public static readonly Flag LadderPeaksCountMismatch = new Flag(4108, "Issue with ladder peak detection. Please check ladder.");

        /// <summary>
        /// Reference ladder sample is not a ladder
        /// </summary>
        public static readonly Flag ReferenceLadderIsNotALadder= new Flag(4103, "Reference ladder sample is not a ladder");

        /// <summary>
        /// Unequal number of ladder peaks in the two surrounding ladders. Sizing will not be available.
        /// </summary>
        public static readonly Flag SurroundingLaddersPeakCountMismatch = new Flag(4107, "Unequal number of ladder peaks in the two surrounding ladders. Sizing will not be available.");
        
        /// <summary>
        /// Several flags share the text "Calibration failed", so only Code tells them apart.
        /// </summary>
        public static readonly Flag DeconvolutionMissingLadderValues = new Flag(4241, "Calibration failed");
        public static readonly Flag DeconvolutionFitOutOfRange = new Flag(4242, "Gaussian fit out of range");

        // DQN analysis Errors
        public static readonly Flag DQNMissingLadderConcentration = new Flag(4222, "Calibration failed");
        public static readonly Flag DQNCalibratorSignalMismatch = new Flag(4223, "Calibration failed");
        public static readonly Flag DQNTwoLaddersRequired = new Flag(4221, "HDL Concentration DQN requires two calibrators to be defined for the chip");
        /// <summary>
        /// These are plain codes, not Flag instances, so a caller builds a Flag with its own
        /// description.
        /// </summary>
        public static readonly int DQNBelowLinearRangeId = 4224;
        public static readonly int DQNAboveLinearRangeId = 4225;

        // HDL analysis errors
        public static readonly Flag HDLCalibratorSignalTooLow = new Flag(4203, "Calibration failed");
        public static readonly Flag HDLSampleDegraded = new Flag(4204, "Anomalous sample profile detected");
        public static readonly Flag HDLInvalidPeaksInCalibrator = new Flag(4205, "Anomalous calibrator sample profile detected");
        public static readonly Flag HDLQC1OutOfRange = new Flag(4201, "QC1 result for HDL 2b% is outside the specified range");
        public static readonly Flag HDLQC2OutOfRange = new Flag(4202, "QC2 result for HDL 2b% is outside the specified range");

        //LDL analysis errors
        public static readonly Flag LDLTwoLaddersRequired = new Flag(4401, "Chip LDL analysis requires two ladders");
        /// <summary>
        /// Numbered 4401 upward in this block; new LDL codes should continue the sequence without
        /// reuse.
        /// </summary>
        public static readonly Flag LDLSingleLadderRequired = new Flag(4402, "Sample/Ladder LDL analysis requires one ladder");
        public static readonly Flag LDLReferenceLadderFailed = new Flag(4403, "Could not generate LDL result for reference ladder");
        public static readonly Flag LDLSecondLadderFailed = new Flag(4404, "Could not generate LDL result for second ladder");
        public static readonly Flag LDLMissingReferenceLadderResult = new Flag(4405, "There is no result for reference ladder available");
        public static readonly Flag LDLNoPeaksFound = new Flag(4406, "No Peaks found in the search area.");

        //QC Test Errors

        /// <summary>
        /// Optical signal too high
        /// </summary>
        public static readonly Flag OpticalSignalTooHigh = new Flag(559, "Optical Signal Too High");
        /// <summary>
        /// RIN and noise codes are exposed only as integers, like the DQN range codes.
        /// </summary>
        public static readonly int RINAnomaly = 4501;
        public static readonly int NoiseSNRTooLow = 4301;

        //Piecewise alignment errors
        public static readonly Flag PiecewiseAlignmentErrorInSample = new Flag(4601, "Incomplete alignment: please make sure that the alignment has completed successfully in both surrounding ladders. Falling back to standard alignment.");
        /// <summary>
        /// Incomplete alignment in ladder: not all expected ladder peaks found
        /// </summary>
        public static readonly Flag PiecewiseAlignmentErrorInLadder = new Flag(4603, "Incomplete alignment: please make sure that all expected ladder peaks have been found in this ladder as well as in the first ladder. Falling back to standard alignment.");
    }
}
