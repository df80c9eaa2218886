// Stand-in for the data-acquisition server behind Interop.DataAcqServer (InstrumentControlClass creates it
// by ProgId). It keeps the connections to instruments: a simulation connection (port 0) is online at once
// and gets a negative handle; a real port (its handle is the port number) has no instrument here and
// reports offline. A run on a simulation connection replays the assay's simulation data file into the
// run's chip data one sample a step (downloading script, running, complete; aborted after StopRun),
// writing the data file and the packet file as it goes. Every notification goes to the sinks advised
// on the connection and to the class's own events, on the thread that created the server.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Runtime.InteropServices;
using Interop.AgtDataContainer;
using Interop.BioReader;
using Interop.DataAcqServer;

namespace Stubs.Servers
{
    [ProgId("DataAcqServer.InstrumentControl")]
    public class AcquisitionServer : EventSource<_IDAQInstrumentControlNotify>
    {
        private const int StepMilliseconds = 250;
        private const int ReplyOK = 1;
        private readonly Dictionary<int, Connection> connections = new Dictionary<int, Connection>();
        // -1 is the contexts' "no connection" (INVALID_CONNECTION): simulation handles start at -2.
        private int lastSimulationHandle = -1;

        private class Connection
        {
            public int Handle;
            public DAQBioReader Reader;
            public readonly List<IDAQInstrumentControlNotify> Sinks = new List<IDAQInstrumentControlNotify>();
            public DAQS_RUN_STATE State = DAQS_RUN_STATE.DAQS_OFFLINE;
            public DAQ_ACQUIRE_STATE Acquire = DAQ_ACQUIRE_STATE.DAQ_DATA_NOT_ACQUIRING;
            public IChipset Chipset;
            public Run Run;
            public string PendingFirmware;
            public int ErrorCode, ErrorLevel;
            public string ErrorText = "";
            public int ClientPID;
        }

        public int PID { get { return Process.GetCurrentProcess().Id; } }

        public int TryGoingOnline(string requiredFirmware, string firmwareFile, bool forceFirmwareDownload, int commPort, int clientProcessID, bool softMode, IDAQInstrumentControlNotify pEvents, out DAQ_Initialization_State state, out string savedDataContainerFilename, out DAQBioReader ppReader)
        {
            // In this stub, requiredFirmware, firmwareFile and forceFirmwareDownload are ignored:
            // going online never checks or downloads firmware, and the downloaded flag in
            // InstrumentWentOnline comes only from the stub reader's event.
            Connection c = Connect(commPort, clientProcessID, softMode, pEvents, out state, out savedDataContainerFilename);
            ppReader = c.Reader;
            return c.Handle;
        }

        /// <summary>Connects to the port that the chip set's first chip names.</summary>
        public int InitConnection(string requiredFirmware, string firmwareFile, bool forceFirmwareDownload, bool softMode, IChipset pDC, int clientProcessID, out DAQ_Initialization_State state, out string savedDataContainerFilename)
        {
            // The firmware arguments go unused here as in TryGoingOnline. The chip set is kept
            // only when no run is going, so it does not replace the chip set of a run already in
            // progress.
            Connection c = Connect(Run.Port(pDC), clientProcessID, softMode, null, out state, out savedDataContainerFilename);
            if (c.Run == null) c.Chipset = pDC;
            return c.Handle;
        }

        public void TerminateConnection(int hConn)
        {
            Connection c = Find(hConn);
            if (c.Run != null) c.Run.StopRequested = true;
            connections.Remove(hConn);
        }

        public void Advice(int hConn, IDAQInstrumentControlNotify pEvents) { Find(hConn).Sinks.Add(pEvents); }

        public void UnAdvise(int hConn, IDAQInstrumentControlNotify pEvents) { Find(hConn).Sinks.Remove(pEvents); }

        public DAQBioReader GetReader(int hConn) { return Find(hConn).Reader; }

        public InstrumentOptions GetInstrumentOptions(int hConn) { return new Options(Find(hConn).Reader.GetInstrumentOptionString()); }

        public DAQS_RUN_STATE GetRunState(int hConn) { return Find(hConn).State; }

        public DAQ_ACQUIRE_STATE GetDataAcquisitionState(int hConn) { return Find(hConn).Acquire; }

        /// <summary>Ready to start a run: online, no run going, a chip in and the lid closed.</summary>
        public bool GetReadyState(int hConn)
        {
            Connection c = Find(hConn);
            IDAQReaderStatus status = c.Reader.GetStatus();
            return c.Run == null && c.Reader.IsOnline() && status.ChipPresent && !status.LidOpen;
        }

        public bool GetErrorState(int hConn, out int errorCode, out int errorLevel, out string pDescription)
        {
            Connection c = Find(hConn);
            errorCode = c.ErrorCode; errorLevel = c.ErrorLevel; pDescription = c.ErrorText;
            return c.ErrorCode != 0;
        }

        public void GetDetails(int hConn, out string company, out string firmwareVers, out string clamShell, out string serialNum, out string instrumentName, out string productId)
        {
            Find(hConn).Reader.GetIdn(out firmwareVers, out productId, out serialNum, out clamShell, out company, out instrumentName);
        }

        /// <summary>Leaves a finished run's state: back to online (or offline).</summary>
        public void ResetRunState(int hConn)
        {
            Connection c = Find(hConn);
            if (c.Run == null) SetState(c, c.Reader.IsOnline() ? DAQS_RUN_STATE.DAQS_ONLINE : DAQS_RUN_STATE.DAQS_OFFLINE);
        }

        public void ResetErrorState(int hConn)
        {
            Connection c = Find(hConn);
            c.ErrorCode = 0; c.ErrorLevel = 0; c.ErrorText = "";
        }

        public void StartRun(int hConn, IChipset pDC, string dataContainerFilename, bool downloadScript, string packetFile)
        {
            Connection c = Find(hConn);
            if (!c.Reader.IsOnline()) throw Fail(c, DAQ_ERROR_CODES.ErrNotOnline, "The instrument is not online.");
            if (c.Run != null) throw Fail(c, DAQ_ERROR_CODES.ErrAlreadyRunning, "A run is already going on this instrument.");
            Run run;
            try { run = new Run(pDC, dataContainerFilename, packetFile); }
            catch (Exception ex) { throw Fail(c, DAQ_ERROR_CODES.ErrOpenSimulationFile, ex.Message); }
            c.Run = run;
            c.Chipset = pDC;
            SetState(c, DAQS_RUN_STATE.DAQS_DOWNLOADING_SCRIPT);
            object script = run.Steps;
            c.Reader.DownloadScript(ref script);
            After(StepMilliseconds, () =>
            {
                SetState(c, DAQS_RUN_STATE.DAQS_RUNNING);
                SetAcquire(c, DAQ_ACQUIRE_STATE.DAQ_DATA_ACQUIRING);
                c.Reader.StartRun();
                After(StepMilliseconds, () => Step(c, run));
            });
        }

        /// <summary>The run ends, aborted, at its next step.</summary>
        public void StopRun(int hConn)
        {
            Connection c = Find(hConn);
            if (c.Run == null || c.Run.StopRequested) return;
            c.Run.StopRequested = true;
            SetState(c, DAQS_RUN_STATE.DAQS_RUN_STOPPING);
        }

        /// <summary>Asks the user first; UserInteractionReply with OK downloads it.</summary>
        public void DownloadFirmware(int hConn, string firmwareFile)
        {
            Connection c = Find(hConn);
            if (!c.Reader.IsOnline()) throw Fail(c, DAQ_ERROR_CODES.ErrNotOnline, "The instrument is not online.");
            c.PendingFirmware = firmwareFile;
            Notify(c, n => n.UserInteractionRequired(c.Handle, string.Format("Download the firmware {0} to the instrument?", firmwareFile), 1));
        }

        public void UserInteractionReply(int hConn, int lngRetVal)
        {
            Connection c = Find(hConn);
            string firmware = c.PendingFirmware;
            if (firmware == null) return;
            c.PendingFirmware = null;
            if (lngRetVal != ReplyOK)
            {
                Error(c, DAQ_ERROR_CODES.ErrFirmwareDownloadCanceled, "Firmware download canceled.");
                return;
            }
            DAQS_RUN_STATE before = c.State;
            SetState(c, DAQS_RUN_STATE.DAQS_DOWNLOADING_FIRMWARE);
            try { c.Reader.DownloadFirmware(firmware); }
            catch (COMException ex) { Error(c, DAQ_ERROR_CODES.ErrFirmwareDownloadFailed, ex.Message); }
            SetState(c, before);
        }

        private void Step(Connection c, Run run)
        {
            if (run.StopRequested)
            {
                Finish(c, run, DAQS_RUN_STATE.DAQS_ABORTED);
                return;
            }
            run.AcquireNext();
            c.Reader.NextStep();
            if (run.Done) Finish(c, run, DAQS_RUN_STATE.DAQS_COMPLETED);
            else After(StepMilliseconds, () => Step(c, run));
        }

        private void Finish(Connection c, Run run, DAQS_RUN_STATE end)
        {
            c.Reader.StopRun();
            run.End(end == DAQS_RUN_STATE.DAQS_ABORTED);
            c.Run = null;
            SetAcquire(c, DAQ_ACQUIRE_STATE.DAQ_DATA_NOT_ACQUIRING);
            SetState(c, end);
        }

        private Connection Connect(int port, int clientProcessID, bool softMode, IDAQInstrumentControlNotify sink, out DAQ_Initialization_State state, out string savedFile)
        {
            Connection c;
            if (port <= 0 || !connections.TryGetValue(port, out c))
            {
                c = new Connection { Handle = port > 0 ? port : --lastSimulationHandle, Reader = new DAQBioReaderClass() };
                connections.Add(c.Handle, c);
                c.Reader.InstrumentWentOnline += (fw, productId, serial, clamShell, company, name, downloaded) =>
                    Notify(c, n => n.InstrumentWentOnline(c.Handle, fw, productId, serial, clamShell, company, name, downloaded));
                c.Reader.InstrumentWentOffline += () => Notify(c, n => n.InstrumentWentOffline(c.Handle));
                c.Reader.StatusChanged += status => Notify(c, n => n.StatusChanged(c.Handle, status));
                c.Reader.DownloadScriptProgress += (value, max) => Notify(c, n => n.DownloadScriptProgress(c.Handle, value, max));
                c.Reader.DownloadFirmwareProgress += (value, max, text) => Notify(c, n => n.DownloadFirmwareProgress(c.Handle, value, max, text));
            }
            if (sink != null) c.Sinks.Add(sink);
            c.ClientPID = clientProcessID;
            Notify(c, n => n.QueryClientPID(ref c.ClientPID));
            state = c.Run != null ? DAQ_Initialization_State.DAQIS_RUNNING : DAQ_Initialization_State.DAQIS_NORMAL;
            savedFile = c.Run != null ? c.Run.DataFile : "";
            if (c.Run == null)
            {
                c.Reader.TryGoingOnline(port, softMode);
                SetState(c, c.Reader.IsOnline() ? DAQS_RUN_STATE.DAQS_ONLINE : DAQS_RUN_STATE.DAQS_OFFLINE);
            }
            return c;
        }

        private Connection Find(int hConn)
        {
            Connection c;
            if (!connections.TryGetValue(hConn, out c)) throw new COMException("No connection " + hConn, Errors.HResult(DAQ_ERROR_CODES.ErrUnknown));
            return c;
        }

        private void SetState(Connection c, DAQS_RUN_STATE state)
        {
            DAQS_RUN_STATE previous = c.State;
            if (previous == state) return;
            c.State = state;
            Notify(c, n => n.RunStateChanged(c.Handle, previous, state));
        }

        private void SetAcquire(Connection c, DAQ_ACQUIRE_STATE state)
        {
            DAQ_ACQUIRE_STATE previous = c.Acquire;
            c.Acquire = state;
            Notify(c, n => n.AcquireStateChanged(c.Handle, previous, state));
        }

        private void Error(Connection c, DAQ_ERROR_CODES code, string text)
        {
            c.ErrorCode = (int)code; c.ErrorLevel = (int)DAQ_ERRORLEVEL.ERRORLEVEL_CRITICAL; c.ErrorText = text;
            Notify(c, n => n.OnError(c.Handle, (int)code, c.ErrorLevel, text));
        }

        private COMException Fail(Connection c, DAQ_ERROR_CODES code, string text)
        {
            Error(c, code, text);
            return new COMException(text, Errors.HResult(code));
        }

        /// <summary>Calls the sinks advised on the connection and the class's own (connection-point) sinks when the call arrives.</summary>
        private void Notify(Connection c, Action<IDAQInstrumentControlNotify> call)
        {
            Post(() => Each(c.Sinks.ToList().Concat(Sinks.Select(s => (IDAQInstrumentControlNotify)new EventSink(s))), call));
        }

        /// <summary>The class's event sink (the source dispinterface) seen as the callback interface.</summary>
        private class EventSink : IDAQInstrumentControlNotify
        {
            private readonly _IDAQInstrumentControlNotify s;
            public EventSink(_IDAQInstrumentControlNotify sink) { s = sink; }
            public void DownloadScriptProgress(int hConn, int value, int max) { s.DownloadScriptProgress(hConn, value, max); }
            public void StatusChanged(int hConn, IDAQReaderStatus pStatus) { s.StatusChanged(hConn, pStatus); }
            public void OnError(int hConn, int number, int level, string description) { s.OnError(hConn, number, level, description); }
            public void InstrumentWentOffline(int hConn) { s.InstrumentWentOffline(hConn); }
            public void InstrumentWentOnline(int hConn, string fw, string productId, string serialNum, string clamShell, string company, string instName, bool downloadedFirmware) { s.InstrumentWentOnline(hConn, fw, productId, serialNum, clamShell, company, instName, downloadedFirmware); }
            public void ReplyReceived(int hConn, string reply) { s.ReplyReceived(hConn, reply); }
            public void ReplyTimeout(int hConn, string reply) { s.ReplyTimeout(hConn, reply); }
            public void InstrumentErrorOccurred(int hConn, string desc, int errorCode, int errorLevel) { s.InstrumentErrorOccurred(hConn, desc, errorCode, errorLevel); }
            public void NewPacketReceived(int hConn, string packet) { s.NewPacketReceived(hConn, packet); }
            public void DownloadFirmwareProgress(int hConn, int value, int max, string description) { s.DownloadFirmwareProgress(hConn, value, max, description); }
            public void UserInteractionRequired(int hConn, string strPrompt, int nButtons, string strTitle, string strHelpFile, int lContext) { s.UserInteractionRequired(hConn, strPrompt, nButtons, strTitle, strHelpFile, lContext); }
            public void RunStateChanged(int hConn, DAQS_RUN_STATE previousState, DAQS_RUN_STATE currentState) { s.RunStateChanged(hConn, previousState, currentState); }
            public void AcquireStateChanged(int hConn, DAQ_ACQUIRE_STATE previousState, DAQ_ACQUIRE_STATE currentState) { s.AcquireStateChanged(hConn, previousState, currentState); }
            public void QueryClientPID(ref int clientPID) { s.QueryClientPID(ref clientPID); }
            public void ClamShellChanged(int hConn, string prevClamShell, string currClamShell) { s.ClamShellChanged(hConn, prevClamShell, currClamShell); }
        }

        private class Options : InstrumentOptions
        {
            private readonly string options;
            public Options(string optionString) { options = optionString ?? ""; }
            public bool HighTemperatureHeaterPlate { get { return options.IndexOf("HighTemperatureHeaterPlate", StringComparison.OrdinalIgnoreCase) >= 0; } }
        }
    }
}
