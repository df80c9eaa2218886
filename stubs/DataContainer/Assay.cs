// Stand-in for the assay management library (Interop.AgtAssayManagement): the Assay is the data container of
// an assay or chip data file (it is an IAgtVespucciDC) and runs the assay's analysis. For each sample with
// data, the analysis integrates the peaks of each channel that has integrator setpoints (Interop.daitgr12mgrc),
// types them (lower/upper marker in the marker windows, ladder peaks in the ladder sample) and writes them
// with the baseline; then it runs the assay's list of analysis steps (AssayBody/AnalysisSteps), each created by
// its ProgId with VB's CreateObject and called through DoTransform with the sample's key and channels set.
// The analysis runs when a data file is opened, when a well's acquisition ends during a run (the chip's
// WellIDAcquiring moves on) and on Analyze. AssayInstrument starts a run on the acquisition server.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Reflection;
using System.Text.RegularExpressions;
using System.Xml;
using Agilent.Bioanalyzer.DataContainer;
using Agilent.Bioanalyzer.DataContainer.DCEnum;
using Interop.AgtDataContainer;
using Interop.dadatac;
using Interop.daitgr12mgrc;

namespace Interop.AgtAssayManagement
{
    public delegate void AnalysisStartedEventHandler(int WellID);
    public delegate void AnalysisFinishedEventHandler(int WellID);
    public delegate void EnterSampleRunEventHandler(int WellID);
    public delegate void ExitSampleRunEventHandler(int WellID);
    public delegate void ProgessTaskEventHandler(int Value, int Max);
    public delegate void ScriptStepChangedEventHandler(ref ScriptStep pVal);

    public enum AgtAnalysisIntersectType
    {
        AgtNoIntersect = 0,
        AgtCircleNewTrace = 1,
    }

    public interface IAssay
    {
        bool ReadOnlyMode { get; }
    }

    public class Assay : VespucciDC, IAssay
    {
        private AssayInstrument instrument;
        private object sdal;

        public event AnalysisStartedEventHandler AnalysisStarted;
        public event AnalysisFinishedEventHandler AnalysisFinished;
        public event EnterSampleRunEventHandler EnterSampleRun;
        public event ExitSampleRunEventHandler ExitSampleRun;
        public event ProgessTaskEventHandler ProgessTask;

        public Assay()
        {
            AnalysisEnabled = true;
        }

        public bool AnalysisEnabled { get; set; }
        public string AppVersion { get; set; }

        /// <summary>True while a sample of the run is being acquired.</summary>
        public bool SampleRunInVisibleRange
        {
            get { return WellIDAcquiring >= 0; }
        }

        public AgtAnalysisIntersectType RealTimeAnalysisIntersect { get; set; }

        public IAgtVespucciDC AgtVespucciDC
        {
            get { return this; }
        }

        public bool ReadOnlyMode
        {
            get { return IsReadOnly; }
        }

        public AssayInstrument AssayInstrument
        {
            get { return instrument ?? (instrument = new AssayInstrument(this)); }
        }

        /// <summary>The well being acquired, -1 when none.</summary>
        public int WellIDAcquiring
        {
            get
            {
                Chip chip = Chipset == null ? null : Chipset.Chips.First();
                return chip == null ? -1 : chip.WellIDAcquiring;
            }
        }

        public void SetSDAL(object sdal)
        {
            this.sdal = sdal;
        }

        public void SetCurrentUserID(string userId)
        {
            CurrentUser = userId;
        }

        /// <summary>Makes the user the owner of the file.</summary>
        public void SetOwner(string userId)
        {
            Chip chip = Chipset.Chips.First();
            if (chip != null) chip.AssayHeader.Owner = userId;
        }

        /// <summary>This holder lets go of the container; it stays open for the others that were handed it (Close closes it).</summary>
        public void ReleaseDC()
        {
        }

        /// <summary>Reads a file and writes it as a new file in the current format.</summary>
        public void Import(string oldFileName, string newFileName, bool analyze)
        {
            var technique = CompressionTechnique;
            base.Open(oldFileName, true);
            CompressionTechnique = technique;
            if (analyze && AnalysisEnabled) Analyze();
            Save(newFileName);
        }

        public override void Open(string fileName, bool readOnly = false, int version = -1)
        {
            base.Open(fileName, readOnly, version);
            if (AnalysisEnabled && Chipset.FileType == FileTypeConstants.FILE_TYPE_DATA) Analyze();
        }

        /// <summary>A well's acquisition ends when the chip's WellIDAcquiring moves on: that well is analysed.</summary>
        protected override void Changed(XmlElement element, string name, string old)
        {
            if (name != "WellIDAcquiring" || element.Name != "Chip") return;
            int previous = string.IsNullOrEmpty(old) ? -1 : int.Parse(old, CultureInfo.InvariantCulture);
            int current = WellIDAcquiring;
            if (previous >= 0)
            {
                if (ExitSampleRun != null) ExitSampleRun(previous);
                if (AnalysisEnabled) Analyze(previous);
            }
            if (current >= 0 && EnterSampleRun != null) EnterSampleRun(current);
            if (instrument != null) instrument.StepChanged(current);
        }

        /// <summary>
        /// Analyses one sample (by Index), or every sample with data when wellId is -1. The reference ladder
        /// is analysed first when it has data and no integration result yet.
        /// </summary>
        public void Analyze(int wellId = -1)
        {
            Chip chip = Chipset.Chips.First();
            DataFile file = chip == null ? null : chip.Files.First();
            if (file == null) return;
            DAMAssayInfoMolecular info = chip.AssayBody.DAAssaySetpoints.DAMAssayInfoMolecular;
            Sample ladder = file.Samples.Item(info.LadderKey);
            var wells = new List<Sample>();
            foreach (Sample s in file.Samples)
                if (wellId < 0 || s.Index == wellId) wells.Add(s);
            if (ladder != null && ladder.HasData)
            {
                // The ladder goes first: the other samples' sizes and concentrations come from its results.
                bool listed = wells.Remove(ladder);
                if (listed || !ladder.DAResultStructures.DARIntegrator.Any(r => r.Succeeded)) wells.Insert(0, ladder);
            }

            List<AnalysisStep> steps = chip.AssayBody.AnalysisSteps.ToList();
            info.AnalysisOn = true;
            try
            {
                foreach (Sample sample in wells.Where(s => s.HasData))
                {
                    if (AnalysisStarted != null) AnalysisStarted(sample.Index);
                    Integrate(chip, sample);
                    for (int i = 0; i < steps.Count; i++)
                    {
                        RunStep(file, sample, steps[i]);
                        if (ProgessTask != null) ProgessTask(i + 1, steps.Count);
                    }
                    // The channels' analysis is done: a later analysis keeps their processed signals.
                    foreach (DAMIntegrator integrator in sample.DASampleSetpoints.DAMIntegrator)
                        sample.DASampleSetpoints.DAMCommon.ItemEnsure(integrator.Channel).Succeeded = true;
                    if (AnalysisFinished != null) AnalysisFinished(sample.Index);
                }
            }
            finally
            {
                info.AnalysisOn = false;
            }
        }

        /// <summary>Creates the step by ProgId and calls DoTransform(ref chipset, ref action, ref result, ref errorMessage).</summary>
        private void RunStep(DataFile file, Sample sample, AnalysisStep step)
        {
            file.FileResults.SampleKey = sample.Index;
            file.FileResults.ActiveSetpointChannel = step.Channel;
            file.FileResults.ActiveResultChannel = step.Channel;
            object transform = Microsoft.VisualBasic.Interaction.CreateObject(step.ProgId, "");
            MethodInfo method = transform.GetType().GetMethod("DoTransform");
            ParameterInfo[] parameters = method.GetParameters();
            var args = new object[]
            {
                Chipset,
                Enum.ToObject(parameters[1].ParameterType.GetElementType(), 0),
                Enum.ToObject(parameters[2].ParameterType.GetElementType(), 0),
                "",
            };
            method.Invoke(transform, args);
            string message = (string)args[3];
            if (string.IsNullOrEmpty(message)) return;
            // "Msg=[ID=<code>, Description='<text>']": the step failed; the sample keeps the error.
            Match m = Regex.Match(message, @"ID=(\d+), Description='(.*)'\]", RegexOptions.Singleline);
            sample.Errors.Add(m.Success ? int.Parse(m.Groups[1].Value, CultureInfo.InvariantCulture) : 4000,
                step.ProgId + ": " + (m.Success ? m.Groups[2].Value : message),
                SeverityConstant.Severity_Error, false, step.Channel, step.Channel);
        }

        // ---- peak integration ----

        private static void Integrate(Chip chip, Sample sample)
        {
            DASampleSetpoints setpoints = sample.DASampleSetpoints;
            foreach (DAMIntegrator integrator in setpoints.DAMIntegrator)
            {
                ChannelIdConstant channel = integrator.Channel;
                DARIntegrator result = sample.DAResultStructures.DARIntegrator.ItemEnsure(channel);
                if (!integrator.Apply || result.Succeeded || !sample.DASignals.DetectorChannels.Exists(channel)) continue;
                SignalData signal = sample.DASignals.DetectorChannels[channel].SignalData;
                float[] y = signal.RawSignal;
                double[] xs = Enumerable.Range(0, y.Length).Select(i => (double)(signal.XStart + i * signal.XStep)).ToArray();
                double[] ys = y.Select(v => (double)v).ToArray();

                DAMCommon common = setpoints.DAMCommon.ItemEnsure(channel);
                var param = new DA12ToneParamClass();
                param.PeakParam.AreaReject = integrator.AreaReject;
                param.PeakParam.InitialSlope = integrator.InitialSlope;
                param.DetectorParam.DataRate = signal.XStep;
                if (common.MaxAnalysisRange > common.MinAnalysisRange)
                {
                    param.AddTimedEvent(0, 0, 6);
                    param.AddTimedEvent(0, common.MinAnalysisRange, -6);
                    param.AddTimedEvent(0, common.MaxAnalysisRange, 6);
                }
                var data = new DA2DDataClass();
                data.CreateExplicitData(ref xs, ref ys);
                DAPeaks found = new DA12ToneIntegratorClass().Integrate(data, param);
                var peaks = Enumerable.Range(1, found.Count()).Select(found.Item).ToList();

                // Baseline levels: the mean signal over one second at the baseline window's start and end.
                DAMBaseline window = setpoints.DAMBaseline.ItemEnsure(channel);
                float startLevel = Level(xs, ys, window.StartTime), endLevel = Level(xs, ys, window.EndTime);
                DARBaseline baseline = sample.DAResultStructures.DARBaseline.ItemEnsure(channel);
                baseline.BaselineStartNiveau = startLevel;
                baseline.BaselineEndNiveau = endLevel;
                baseline.BaselineNiveau = (startLevel + endLevel) / 2;
                double noise = Noise(xs, ys, window.StartTime);

                var types = new PeakType[peaks.Count];
                int lower = Tallest(peaks, integrator.LowerMarkerStart, integrator.LowerMarkerEnd);
                int upper = Tallest(peaks, integrator.UpperMarkerStart, integrator.UpperMarkerEnd);
                if (lower >= 0) types[lower] |= PeakType.CalculatedLowerMarker;
                if (upper >= 0) types[upper] |= PeakType.CalculatedUpperMarker;
                if (sample.Category == SampleCategoryConstant.SampleCategory_Ladder)
                {
                    // The ladder's fragments: the lower marker and the tallest peaks after it, one per defined size.
                    int count = chip.AssayBody.DAAssaySetpoints.DAMAssayInfoMolecular.LadderPeaks.Length;
                    var ladder = Enumerable.Range(0, peaks.Count).Where(i => lower < 0 || i > lower)
                        .OrderByDescending(i => peaks[i].Height).Take(lower < 0 ? count : count - 1).ToList();
                    if (lower >= 0) ladder.Add(lower);
                    foreach (int i in ladder) types[i] |= PeakType.Ladder;
                }

                result.PeaksMolecular.DeleteAll();
                float total = 0;
                for (int i = 0; i < peaks.Count; i++)
                {
                    DAPeak p = peaks[i];
                    PeakMolecular peak = result.PeaksMolecular.Add();
                    peak.PeakType = types[i];
                    peak.Observations = "";
                    peak.Area = (float)p.Area;
                    peak.TimeCorrectedArea = (float)(p.Area / p.RetentionTime);
                    peak.Height = (float)p.Height;
                    peak.PeakBaseline = (float)p.Baseline;
                    peak.PeakWidth = (float)p.Width;
                    peak.StartTime = peak.AlignedStartTime = (float)p.StartTime;
                    peak.EndTime = peak.AlignedEndTime = (float)p.EndTime;
                    peak.MigrationTime = peak.AlignedMigrationTime = (float)p.RetentionTime;
                    peak.SignalToNoiseRatio = noise > 0 ? (float)(p.Height / noise) : 0;
                    if ((lower < 0 || i > lower) && (upper < 0 || i < upper)) total += (float)p.Area;
                }
                result.TotalArea = total;
                result.Succeeded = true;
            }
        }

        private static int Tallest(List<DAPeak> peaks, float from, float to)
        {
            int best = -1;
            for (int i = 0; i < peaks.Count; i++)
                if (to > from && peaks[i].RetentionTime >= from && peaks[i].RetentionTime <= to && (best < 0 || peaks[i].Height > peaks[best].Height))
                    best = i;
            return best;
        }

        private static IEnumerable<double> Window(double[] x, double[] y, float center)
        {
            return Enumerable.Range(0, x.Length).Where(i => Math.Abs(x[i] - center) <= 0.5).Select(i => y[i]);
        }

        private static float Level(double[] x, double[] y, float time)
        {
            var values = Window(x, y, time).ToList();
            return values.Count == 0 ? 0 : (float)values.Average();
        }

        /// <summary>The standard deviation of the signal over one second at the given time.</summary>
        private static double Noise(double[] x, double[] y, float time)
        {
            var values = Window(x, y, time).ToList();
            if (values.Count < 2) return 0;
            double mean = values.Average();
            return Math.Sqrt(values.Sum(v => (v - mean) * (v - mean)) / (values.Count - 1));
        }
    }

    /// <summary>A step of the run script.</summary>
    public class ScriptStep
    {
        public string Description { get; internal set; }
    }

    /// <summary>Runs the assay's chip on an instrument through the acquisition server.</summary>
    public class AssayInstrument
    {
        private readonly Assay assay;

        public event ScriptStepChangedEventHandler ScriptStepChanged;

        internal AssayInstrument(Assay assay)
        {
            this.assay = assay;
            CurrentScriptStep = new ScriptStep { Description = "Idle" };
        }

        public ScriptStep CurrentScriptStep { get; private set; }

        /// <summary>Starts the run of the assay's chip set on the server's connection; the data go to dataFile,
        /// which becomes the container's file (the assay file is left as it was).</summary>
        public void StartRun(object instrumentControl, int connectionHandle, string dataFile)
        {
            Chip chip = assay.Chipset.Chips.First();
            string packetFile = chip == null ? "" : chip.PacketFileName;
            instrumentControl.GetType().InvokeMember("StartRun", BindingFlags.InvokeMethod, null, instrumentControl,
                new object[] { connectionHandle, assay.Chipset, dataFile, true, packetFile });
            assay.Save(dataFile);
        }

        internal void StepChanged(int well)
        {
            ScriptStep step = new ScriptStep { Description = well >= 0 ? "Acquiring sample " + well : "Idle" };
            CurrentScriptStep = step;
            if (ScriptStepChanged != null) ScriptStepChanged(ref step);
        }
    }
}
