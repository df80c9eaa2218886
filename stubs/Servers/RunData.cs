// Stand-in part of the acquisition server: a run's chip data. It replays the assay's simulation data file
// (the first chip's AssayHeader.SimulationFile) into the run's chip one sample a step (the chip's data
// status says acquiring, then aborted or none; each acquired sample is marked finished), logs what the
// instrument sent for each step in the run's packet file (a line a detector channel: step, raw signal),
// and writes the run's data file after each step and at the end.
using System;
using System.IO;
using System.Linq;
using Agilent.Bioanalyzer.DataContainer;
using Agilent.Bioanalyzer.DataContainer.DCEnum;
using Interop.AgtDataContainer;

namespace Stubs.Servers
{
    internal class Run
    {
        public readonly string DataFile, PacketFile;
        public readonly string[] Steps;
        public bool StopRequested;
        private readonly IChipset chipset;
        private readonly Chip chip;
        private readonly SampleCollection target, source;
        private int next;

        public Run(IChipset runChipset, string dataFile, string packetFile)
        {
            chipset = runChipset;
            DataFile = dataFile;
            PacketFile = packetFile;
            chip = runChipset.Chips.First();
            target = chip.Files.First().Samples;
            string simulationFile = chip.AssayHeader.SimulationFile;
            if (string.IsNullOrEmpty(simulationFile) || !File.Exists(simulationFile)) throw new FileNotFoundException("Simulation file not found: " + simulationFile);
            var simulation = new Interop.AgtAssayManagement.Assay();
            simulation.Open(simulationFile);
            source = simulation.Chipset.Chips.First().Files.First().Samples;
            Steps = Enumerable.Range(1, source.Count).Select(i => "Acquiring sample " + i).ToArray();
            chip.DataStatus.Description = DescriptionConstant.itDATA_STATUS_ACQUIRING;
        }

        public bool Done { get { return next >= Steps.Length; } }

        /// <summary>Copies the next sample's signals from the simulation data into the run's chip.</summary>
        public void AcquireNext()
        {
            chip.WellIDAcquiring = next;
            DASignals signals = source.ItemAt(next).DASignals;
            Sample sample = target.ItemAt(next);
            sample.DASignals.CopyFrom(signals);
            sample.DataStatus.FinishedDataAcq = true;
            if (!string.IsNullOrEmpty(PacketFile))
                foreach (DetectorChannel channel in signals.DetectorChannels)
                    File.AppendAllText(PacketFile, next + "\t" + string.Join(" ", channel.SignalData.RawSignal) + Environment.NewLine);
            next++;
            Save();
        }

        public void End(bool aborted)
        {
            chip.DataStatus.Description = aborted ? DescriptionConstant.itDATA_STATUS_ABORTED : DescriptionConstant.itDATA_STATUS_NONE;
            chip.WellIDAcquiring = -1;
            Save();
        }

        private void Save()
        {
            if (!string.IsNullOrEmpty(DataFile)) chipset.SaveAs(DataFile);
        }

        internal static int Port(IChipset chipset) { return chipset.Chips.First().ComPortSettings.ComPort; }
    }
}
