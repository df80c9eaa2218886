// Stand-in for the instrument reader behind Interop.BioReader (DAQBioReaderClass creates it by ProgId): a
// simulated instrument. Port 0 (or below) is the simulation, which is online at once with a chip in place;
// a real port has no instrument here and stays offline. The acquisition server downloads a run's script
// (one step a sample) and steps through it; every step is reported as progress and as status events.
using System;
using System.IO;
using System.Runtime.InteropServices;
using Interop.BioReader;

namespace Stubs.Servers
{
    [ProgId("BioReader.DAQBioReader")]
    public class SimulatedReader : EventSource<_IDAQBioReaderEvents>
    {
        private const string Company = "Simulation", ProductId = "", SerialNumber = "DEMO", InstrumentName = "Simulated instrument";
        private readonly ReaderStatus status = new ReaderStatus();
        private bool online;
        private string firmware = "";
        private string[] script = new string[0];

        public void TryGoingOnline(int port, bool softMode)
        {
            online = port <= 0;
            status.Initialized = online;
            status.ChipPresent = online;
            status.NotReady = !online;
            if (online) Fire(s => s.InstrumentWentOnline(firmware, ProductId, SerialNumber, "", Company, InstrumentName, false));
            else Fire(s => s.InstrumentWentOffline());
            Fire(s => s.StatusChanged(status));
        }

        public bool IsOnline() { return online; }

        public void GoOffline()
        {
            online = false;
            status.Initialized = false;
            Fire(s => s.InstrumentWentOffline());
        }

        public void GetIdn(out string firmware, out string productId, out string serialNo, out string clamShell, out string company, out string instName)
        {
            firmware = this.firmware; productId = ProductId; serialNo = SerialNumber; clamShell = GetClamshell(); company = Company; instName = InstrumentName;
        }

        public string GetClamshell() { return ""; }

        public string GetInstrumentOptionString() { return ""; }

        public IDAQReaderStatus GetStatus() { return status; }

        /// <summary>Reports the whole current status again, as the status events would have.</summary>
        public void TriggerEvents()
        {
            Fire(s =>
            {
                s.StatusChanged(status);
                s.LidOpenStatusChanged(status.LidOpen);
                s.ChipPresentStatusChanged(status.ChipPresent);
                s.TestRunningStatusChanged(status.TestRunning);
                s.NotReadyStatusChanged(status.NotReady);
                s.CurrentScriptStepStatusChanged(status.CurrentScriptStep, status.CurrentScriptStep);
                s.ProgressTask(DAQ_ProgressTaskIds.DAQ_PTID_SCRIPT_EXECUTION, Describe(status.CurrentScriptStep), 0, script.Length, status.CurrentScriptStep);
            });
        }

        /// <summary>The script is the run's list of step descriptions, one a sample.</summary>
        public bool DownloadScript(ref object script)
        {
            if (!online) return false;
            string[] steps = (string[])script;
            this.script = steps;
            for (int i = 1; i <= steps.Length; i++)
            {
                int done = i;
                Fire(s => s.DownloadScriptProgress(done, steps.Length));
            }
            return true;
        }

        public void StartRun()
        {
            status.CurrentScriptStep = 0;
            SetTestRunning(true);
        }

        public void NextStep()
        {
            int previous = status.CurrentScriptStep, step = previous + 1;
            status.CurrentScriptStep = step;
            string text = Describe(step);
            Fire(s =>
            {
                s.CurrentScriptStepStatusChanged(previous, step);
                s.ProgressTask(DAQ_ProgressTaskIds.DAQ_PTID_SCRIPT_EXECUTION, text, 0, script.Length, step);
            });
        }

        public void StopRun() { SetTestRunning(false); }

        /// <summary>Takes the firmware file in chunks, reporting each; the file's name is the new firmware.</summary>
        public void DownloadFirmware(string firmwareFile)
        {
            if (!online) throw new COMException("The instrument is not online.", Errors.HResult(Interop.DataAcqServer.DAQ_ERROR_CODES.ErrNotOnline));
            if (!File.Exists(firmwareFile)) throw new COMException("Firmware file not found: " + firmwareFile, Errors.HResult(Interop.DataAcqServer.DAQ_ERROR_CODES.ErrFWDownloadFailed));
            int chunks = (int)Math.Max(1, (new FileInfo(firmwareFile).Length + 4095) / 4096);
            for (int i = 1; i <= chunks; i++)
            {
                int done = i;
                Fire(s => s.DownloadFirmwareProgress(done, chunks, "Downloading firmware " + Path.GetFileName(firmwareFile)));
            }
            firmware = Path.GetFileNameWithoutExtension(firmwareFile);
        }

        private void SetTestRunning(bool running)
        {
            status.TestRunning = running;
            Fire(s => { s.TestRunningStatusChanged(running); s.StatusChanged(status); });
        }

        private string Describe(int step)
        {
            return step >= 1 && step <= script.Length ? script[step - 1] : "";
        }

        private class ReaderStatus : IDAQReaderStatus
        {
            public bool Initialized { get; set; }
            public bool LidOpen { get; set; }
            public bool NoStart { get; set; }
            public bool TestRunning { get; set; }
            public bool ChipPresent { get; set; }
            public bool HeaterOn { get; set; }
            public bool RedLaserOn { get; set; }
            public bool BlueLedOn { get; set; }
            public int CurrentScriptStep { get; set; }
            public int NumErrors { get; set; }
            public object TestProperty { get; set; }
            public bool NotReady { get; set; }
        }
    }

    /// <summary>HRESULTs of the servers' error codes (Interop.DataAcqServer.DAQ_ERROR_CODES).</summary>
    internal static class Errors
    {
        public static int HResult(Interop.DataAcqServer.DAQ_ERROR_CODES code) { return unchecked((int)0x80040000) | (int)code; }
    }
}
