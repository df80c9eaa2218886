using System;
using System.IO;
using System.Linq;
using Agilent.Bioanalyzer.DataContainer;
using Agilent.Bioanalyzer.DataContainer.DCEnum;
using Interop.AgtAssayManagement;

namespace Analysis.Tests
{
    /// <summary>
    /// The shipped RNA chip data file, analysed by the assay as the program does when it opens the file.
    /// </summary>
    internal static class ChipData
    {
        internal const ChannelIdConstant Ch = ChannelIdConstant.Channel1;

        internal static readonly string DataFilePath =
            Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "install", "Assays", "RNA_Nano_Simulation.xad"));

        /// <summary>Opens the data file; the assay analyses it on open.</summary>
        internal static DataFile Analysed()
        {
            return Open(DataFilePath, null).Chipset.Chips.First().Files.First();
        }

        /// <summary>Opens the data file unanalysed, lets the test change it, then runs the assay's analysis.</summary>
        internal static DataFile Analysed(Action<Chip> change)
        {
            return Open(DataFilePath, change).Chipset.Chips.First().Files.First();
        }

        /// <summary>Analyses a copy of the data file whose step list names another class for a step.</summary>
        internal static DataFile AnalysedWithStep(string progId, string replacement)
        {
            string copy = Path.Combine(Path.GetTempPath(), "Analysis.Tests." + replacement + ".xad");
            File.WriteAllText(copy, File.ReadAllText(DataFilePath).Replace("ProgId=\"" + progId + "\"", "ProgId=\"" + replacement + "\""));
            try
            {
                return Open(copy, null).Chipset.Chips.First().Files.First();
            }
            finally
            {
                File.Delete(copy);
            }
        }

        internal static Assay Open(string path, Action<Chip> change)
        {
            var assay = new Assay { AnalysisEnabled = change == null };
            assay.Open(path, true);
            if (change != null)
            {
                change(assay.Chipset.Chips.First());
                assay.Analyze();
            }
            return assay;
        }

        internal static DASampleSetpoints Setpoints(this Chip chip)
        {
            return chip.AssayBody.DASampleSetpoints;
        }

        internal static DAMAssayInfoMolecular AssayInfo(this Chip chip)
        {
            return chip.AssayBody.DAAssaySetpoints.DAMAssayInfoMolecular;
        }

        internal static Sample Sample(this DataFile file, int index)
        {
            return file.Samples.Item(index);
        }

        internal static DAResultStructures Results(this DataFile file, int index)
        {
            return file.Samples.Item(index).DAResultStructures;
        }

        internal static PeakMolecular[] Peaks(this DataFile file, int index)
        {
            return file.Results(index).DARIntegrator[Ch].PeaksMolecular.ToArray();
        }

        internal static SignalData Signal(this Sample sample)
        {
            return sample.DASignals.DetectorChannels[Ch].SignalData;
        }
    }
}
