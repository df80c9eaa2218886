// Tests of 009 and 010 through the classes as the Instrument (005) and Verification (002) contexts call them:
// New InstrumentControl, its connections, state and notifications, the reader it hands out, and a run
// on the simulated instrument.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading;
using Interop.BioReader;
using Interop.DataAcqServer;
using Xunit;

namespace Interop.Tests
{
    /// <summary>Records the notifications of a connection, as 005's implementations of the interface receive them.</summary>
    public class Recorder : IDAQInstrumentControlNotify
    {
        /// <summary>
        /// Filled from the connection's callbacks. Add and Has lock on this list, so a read from a
        /// PumpUntil condition never overlaps a write. Texts take the forms the tests match:
        /// "online h", "offline h", "error n", "firmware v/m", "state S", "acquire S", "ask".
        /// </summary>
        public readonly List<string> Events = new List<string>();
        /// <summary>
        /// Every run state received since connecting, in arrival order, appended under the Events
        /// lock.
        /// </summary>
        public readonly List<DAQS_RUN_STATE> States = new List<DAQS_RUN_STATE>();
        /// <summary>
        /// Answer given to every prompt: the firmware test sets 2 to cancel and 1 to accept; it
        /// stays −1 until a test sets it.
        /// </summary>
        public int Reply = -1;
        /// <summary>
        /// Must be set before any prompt arrives, because UserInteractionRequired replies through
        /// it.
        /// </summary>
        public InstrumentControl Daq;

        public bool Has(string text) { lock (Events) return Events.Contains(text); }
        private void Add(string text) { lock (Events) Events.Add(text); }

        public void DownloadScriptProgress(int hConn, int value, int max) { Add("script " + value + "/" + max); }
        public void StatusChanged(int hConn, IDAQReaderStatus pStatus) { Add("status"); }
        public void OnError(int hConn, int number, int level, string description) { Add("error " + number); }
        public void InstrumentWentOffline(int hConn) { Add("offline " + hConn); }
        public void InstrumentWentOnline(int hConn, string fw, string productId, string serialNum, string clamShell, string company, string instName, bool downloadedFirmware) { Add("online " + hConn); }
        public void ReplyReceived(int hConn, string reply) { }
        public void ReplyTimeout(int hConn, string reply) { }
        public void InstrumentErrorOccurred(int hConn, string desc, int errorCode, int errorLevel) { }
        public void NewPacketReceived(int hConn, string packet) { }
        public void DownloadFirmwareProgress(int hConn, int value, int max, string description) { Add("firmware " + value + "/" + max); }
        /// <summary>
        /// Records "ask" and answers on the same connection with Reply, so no dialog is shown and
        /// the server receives Reply as the user's choice.
        /// </summary>
        public void UserInteractionRequired(int hConn, string strPrompt, int nButtons, string strTitle, string strHelpFile, int lContext)
        {
            Add("ask");
            Daq.UserInteractionReply(hConn, Reply);
        }
        public void RunStateChanged(int hConn, DAQS_RUN_STATE previousState, DAQS_RUN_STATE currentState) { lock (Events) States.Add(currentState); Add("state " + currentState); }
        public void AcquireStateChanged(int hConn, DAQ_ACQUIRE_STATE previousState, DAQ_ACQUIRE_STATE currentState) { Add("acquire " + currentState); }
        /// <summary>
        /// Reports this test process's id; the simulation test then checks that the server's PID
        /// equals it.
        /// </summary>
        public void QueryClientPID(ref int clientPID) { clientPID = Process.GetCurrentProcess().Id; }
        public void ClamShellChanged(int hConn, string prevClamShell, string currClamShell) { }
    }

    /// <summary>The client's UI thread: posts wait in a queue until the test pumps them.</summary>
    public sealed class UiThread : SynchronizationContext, IDisposable
    {
        /// <summary>
        /// Callbacks posted to this context; only PumpUntil runs them, on the thread that calls it.
        /// </summary>
        private readonly Queue<Action> queue = new Queue<Action>();
        /// <summary>
        /// Field initializers run before the constructor body, so this holds the context that was
        /// current before the constructor replaces it; Dispose puts it back.
        /// </summary>
        private readonly SynchronizationContext previous = Current;
        public int Pumped;

        /// <summary>
        /// Installs this instance as the current context of the constructing thread, so a post to
        /// SynchronizationContext.Current on this thread goes into the queue.
        /// </summary>
        public UiThread() { SetSynchronizationContext(this); }

        /// <summary>
        /// Only enqueues, so a posted callback never runs at once; the tests rely on this to check
        /// that nothing arrived before pumping.
        /// </summary>
        public override void Post(SendOrPostCallback d, object state) { lock (queue) queue.Enqueue(() => d(state)); }

        /// <summary>Runs what was posted until the condition holds (or the time runs out).</summary>
        public void PumpUntil(Func<bool> done, int seconds = 30)
        {
            // The condition is checked before each callback, one callback runs per turn, and an
            // empty queue costs a 10 ms sleep. Reaching the limit ends the loop without failing,
            // so callers assert the condition again afterwards.
            DateTime end = DateTime.Now.AddSeconds(seconds);
            while (!done() && DateTime.Now < end)
            {
                Action next = null;
                lock (queue) if (queue.Count > 0) next = queue.Dequeue();
                if (next == null) Thread.Sleep(10);
                else { next(); Pumped++; }
            }
        }

        /// <summary>
        /// Restores the previous context; the using blocks make this run even when an assert
        /// throws.
        /// </summary>
        public void Dispose() { SetSynchronizationContext(previous); }
    }

    public class AcquisitionServerTests
    {
        /// <summary>
        /// Builds the code a COMException carries for a server error: the enum value OR-ed into the
        /// fixed high bits 0x80040000, as the stop test also does inline.
        /// </summary>
        private static int HResult(DAQ_ERROR_CODES code) { return unchecked((int)0x80040000) | (int)code; }

        /// <summary>
        /// Goes online on the given port with this process's id and the recorder as sink, discards
        /// the state and saved values, and returns the handle. Port 0 gives a simulated connection
        /// with a negative handle; port 3 gives handle 3.
        /// </summary>
        private static int Connect(InstrumentControl daq, int port, Recorder sink, out DAQBioReader reader)
        {
            DAQ_Initialization_State state;
            string saved;
            return daq.TryGoingOnline("1.0", "firmware.bin", false, port, Process.GetCurrentProcess().Id, true, sink, out state, out saved, out reader);
        }

        [Fact]
        public void RealPortReportsOfflineAndRefusesARun()
        {
            using (var ui = new UiThread())
            {
                InstrumentControl daq = new InstrumentControl();
                var rec = new Recorder { Daq = daq };
                DAQBioReader reader;
                int hConn = Connect(daq, 3, rec, out reader);
                var state = (IDAQInstrumentState)daq;

                // On port 3 the handle equals the port, and the connection stays offline and not
                // ready.
                Assert.Equal(3, hConn);
                Assert.Equal(DAQS_RUN_STATE.DAQS_OFFLINE, state.GetRunState(hConn));
                Assert.False(state.GetReadyState(hConn));
                // The offline notification reaches the recorder only through the pumped queue.
                ui.PumpUntil(() => rec.Has("offline 3"));
                Assert.True(rec.Has("offline 3"));
                // A run on an offline connection fails with ErrNotOnline. GetErrorState keeps
                // reporting that code, as the bare value without the high bits, until
                // ResetErrorState clears it.
                var ex = Assert.Throws<COMException>(() => daq.StartRun(hConn, null, "run.xad", true, ""));
                Assert.Equal(HResult(DAQ_ERROR_CODES.ErrNotOnline), ex.ErrorCode);
                int code, level;
                string text;
                Assert.True(state.GetErrorState(hConn, out code, out level, out text));
                Assert.Equal((int)DAQ_ERROR_CODES.ErrNotOnline, code);
                state.ResetErrorState(hConn);
                Assert.False(state.GetErrorState(hConn, out code, out level, out text));
                // After TerminateConnection the handle is unknown, and state queries on it throw.
                daq.TerminateConnection(hConn);
                Assert.Throws<COMException>(() => state.GetRunState(hConn));
            }
        }

        [Fact]
        public void SimulationIsOnlineAtOnceAndEventsReachTheCreatorsThread()
        {
            using (var ui = new UiThread())
            {
                InstrumentControl daq = new InstrumentControl();
                var rec = new Recorder { Daq = daq };
                var classEvents = new List<string>();
                // Class events are raised besides the sink calls; the status event with a chip
                // present and the PID query also arrive only through the queue.
                daq.InstrumentWentOnline += (h, fw, productId, serial, clamShell, company, name, downloaded) => classEvents.Add("online " + h);
                daq.StatusChanged += (h, status) => classEvents.Add("status " + status.ChipPresent);
                daq.QueryClientPID += (ref int pid) => classEvents.Add("pid " + pid);
                DAQBioReader reader;
                int hConn = Connect(daq, 0, rec, out reader);
                var state = (IDAQInstrumentState)daq;

                // The simulation is online and ready as soon as TryGoingOnline returns, but
                // nothing reaches the recorder until the test pumps, which shows that
                // notifications are posted to the creating thread's context.
                Assert.True(hConn < 0);
                Assert.Equal(DAQS_RUN_STATE.DAQS_ONLINE, state.GetRunState(hConn));
                Assert.True(state.GetReadyState(hConn));
                Assert.Empty(rec.Events);
                ui.PumpUntil(() => rec.Has("online " + hConn) && classEvents.Contains("status True"));
                Assert.Contains("online " + hConn, classEvents);
                Assert.Contains("pid " + Process.GetCurrentProcess().Id, classEvents);
                Assert.Equal(Process.GetCurrentProcess().Id, daq.PID);

                // 005's InstrumentUtilities and ProgressBarControl: the reader from GetReader, its status and TriggerEvents.
                DAQBioReader fromServer = daq.GetReader(hConn);
                // GetReader returns the same reader object that TryGoingOnline handed out.
                Assert.Same(reader, fromServer);
                Assert.True(fromServer.GetStatus().ChipPresent);
                Assert.False(fromServer.GetStatus().LidOpen);
                var progress = new List<DAQ_ProgressTaskIds>();
                fromServer.ProgressTask += (id, text, min, max, act) => progress.Add(id);
                // TriggerEvents raises nothing synchronously; after pumping, exactly one progress
                // task, script execution, must have arrived.
                fromServer.TriggerEvents();
                Assert.Empty(progress);
                ui.PumpUntil(() => progress.Count > 0);
                Assert.Equal(DAQ_ProgressTaskIds.DAQ_PTID_SCRIPT_EXECUTION, progress.Single());
            }
        }

        [Fact]
        public void FirmwareIsDownloadedOnlyAfterTheUserAgrees()
        {
            // A 10000-byte zero-filled file under a unique temporary name is used as firmware, and
            // the finally block removes it.
            string firmware = Path.Combine(Path.GetTempPath(), "Interop.Tests.fw" + Guid.NewGuid().ToString("N") + ".bin");
            File.WriteAllBytes(firmware, new byte[10000]);
            try
            {
                using (var ui = new UiThread())
                {
                    InstrumentControl daq = new InstrumentControl();
                    var rec = new Recorder { Daq = daq, Reply = 2 /* DialogResult.Cancel, as 005 replies */ };
                    DAQBioReader reader;
                    int hConn = Connect(daq, 0, rec, out reader);
                    var state = (IDAQInstrumentState)daq;

                    // With Reply 2 the prompt is refused, so the download ends with
                    // ErrFirmwareDownloadCanceled and progress never reaches 3/3.
                    daq.DownloadFirmware(hConn, firmware);
                    ui.PumpUntil(() => rec.Has("error " + (int)DAQ_ERROR_CODES.ErrFirmwareDownloadCanceled));
                    Assert.True(rec.Has("ask"));
                    Assert.True(rec.Has("error " + (int)DAQ_ERROR_CODES.ErrFirmwareDownloadCanceled));
                    Assert.False(rec.Has("firmware 3/3"));

                    rec.Reply = 1; // DialogResult.OK
                    // With Reply 1 progress reaches 3/3, and the run states received since
                    // connecting are exactly online, downloading firmware, online.
                    daq.DownloadFirmware(hConn, firmware);
                    ui.PumpUntil(() => rec.Has("firmware 3/3") && rec.States.Count == 3);
                    Assert.True(rec.Has("firmware 3/3"));
                    Assert.Equal(new[] { DAQS_RUN_STATE.DAQS_ONLINE, DAQS_RUN_STATE.DAQS_DOWNLOADING_FIRMWARE, DAQS_RUN_STATE.DAQS_ONLINE }, rec.States.ToArray());
                    string company, version, clamShell, serial, name, productId;
                    state.GetDetails(hConn, out company, out version, out clamShell, out serial, out name, out productId);
                    // The version reported afterwards is the firmware file's name without its
                    // extension.
                    Assert.Equal(Path.GetFileNameWithoutExtension(firmware), version);
                }
            }
            finally { File.Delete(firmware); }
        }
    }
}
