// Tests of a run on the simulated instrument (the shipped RNA assay and its simulation data file) through
// the assay's StartRun as 005 calls it, and of 008's audit trail over a data container's transactions as
// 001 calls it.
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Xml;
using Agilent.Bioanalyzer.DataContainer;
using Agilent.Bioanalyzer.DataContainer.DCEnum;
using Interop.AgtDataContainer;
using Interop.BioReader;
using Interop.DataAcqServer;
using Interop.ObvaLin;
using Xunit;

namespace Interop.Tests
{
    public class RunTests
    {
        private static string AssayFile()
        {
            // Takes the first .xsy file in the install Assays folder beside the test output;
            // GetFiles gives no fixed order, and First throws when the folder has none.
            string assays = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "install", "Assays");
            return Directory.GetFiles(assays, "*.xsy").First();
        }

        /// <summary>Opens the assay and connects it, as 005 does: InitConnection on the chip set, then Advice.</summary>
        private static Interop.AgtAssayManagement.Assay Connect(InstrumentControl daq, Recorder rec, out int hConn)
        {
            var assay = new Interop.AgtAssayManagement.Assay();
            string file = AssayFile();
            assay.Open(file);
            var header = assay.Chipset.Chips.First().AssayHeader;
            // Keeps only the file name of the header's simulation file and looks for it in the
            // assay's own folder.
            header.SimulationFile = Path.Combine(Path.GetDirectoryName(file), Path.GetFileName(header.SimulationFile));
            DAQ_Initialization_State state;
            string saved;
            // InitConnection receives the chip set and process id but no sink; Advice then
            // attaches the recorder, which receives the connection's notifications from then on.
            hConn = daq.InitConnection("1.0", "firmware.bin", false, false, (IChipset)assay.Chipset, Process.GetCurrentProcess().Id, out state, out saved);
            daq.Advice(hConn, rec);
            return assay;
        }

        private static float[][] RawSignals(Sample sample)
        {
            // One raw signal array per detector channel, in channel order.
            return sample.DASignals.DetectorChannels.Select(channel => channel.SignalData.RawSignal).ToArray();
        }

        [Fact]
        public void SimulatedRunReplaysTheSimulationDataIntoTheDataFile()
        {
            // The data file and a packet file of the same name with .pck live in the temporary
            // folder; the finally block removes both.
            string dataFile = Path.Combine(Path.GetTempPath(), "Interop.Tests.run" + Guid.NewGuid().ToString("N") + ".xad");
            string packetFile = Path.ChangeExtension(dataFile, ".pck");
            try
            {
                using (var ui = new UiThread())
                {
                    InstrumentControl daq = new InstrumentControl();
                    var rec = new Recorder { Daq = daq };
                    int hConn;
                    var assay = Connect(daq, rec, out hConn);
                    // As in the simulation tests, the handle is negative.
                    Assert.True(hConn < 0);
                    // The packet file name is set on the chip before StartRun.
                    assay.Chipset.Chips.First().PacketFileName = packetFile;
                    assay.AssayInstrument.StartRun(daq, hConn, dataFile);
                    ui.PumpUntil(() => rec.Has("state DAQS_COMPLETED"));

                    // Run states must arrive in exactly this order, and afterwards no well is
                    // acquiring.
                    Assert.Equal(new[] { DAQS_RUN_STATE.DAQS_ONLINE, DAQS_RUN_STATE.DAQS_DOWNLOADING_SCRIPT, DAQS_RUN_STATE.DAQS_RUNNING, DAQS_RUN_STATE.DAQS_COMPLETED }, rec.States.ToArray());
                    Assert.True(rec.Has("acquire DAQ_DATA_NOT_ACQUIRING"));
                    Assert.Equal(-1, assay.WellIDAcquiring);
                    // The acquired file is compared with the simulation file the run replays: the
                    // same sample count and, for each sample, the same raw signals on every
                    // channel, with acquisition marked finished.
                    var simulation = new Interop.AgtAssayManagement.Assay();
                    simulation.Open(assay.Chipset.Chips.First().AssayHeader.SimulationFile);
                    var run = new VespucciDC();
                    run.Open(dataFile);
                    var expected = simulation.Chipset.Chips.First().Files.First().Samples;
                    var acquired = run.Chipset.Chips.First().Files.First().Samples;
                    Assert.True(expected.Count > 0);
                    Assert.Equal(expected.Count, acquired.Count);
                    for (int i = 0; i < expected.Count; i++)
                    {
                        float[][] signals = RawSignals(expected.ItemAt(i));
                        Assert.NotEmpty(signals.First());
                        Assert.Equal(signals, RawSignals(acquired.ItemAt(i)));
                        Assert.True(acquired.ItemAt(i).DataStatus.FinishedDataAcq);
                    }
                    // The packet file's first tab-separated column, taken distinct in order of
                    // first appearance, must be exactly 0 up to count − 1, so packets appear for
                    // every sample index and no other, and first in index order.
                    Assert.Equal(Enumerable.Range(0, expected.Count).Select(i => i.ToString()),
                        File.ReadAllLines(packetFile).Select(line => line.Split('\t')[0]).Distinct());
                }
            }
            finally { File.Delete(dataFile); File.Delete(packetFile); }
        }

        [Fact]
        public void StoppedRunEndsAbortedAndASecondStartIsRefusedWhileRunning()
        {
            string dataFile = Path.Combine(Path.GetTempPath(), "Interop.Tests.stop" + Guid.NewGuid().ToString("N") + ".xad");
            try
            {
                using (var ui = new UiThread())
                {
                    InstrumentControl daq = new InstrumentControl();
                    var rec = new Recorder { Daq = daq };
                    int hConn;
                    var assay = Connect(daq, rec, out hConn);
                    assay.AssayInstrument.StartRun(daq, hConn, dataFile);
                    ui.PumpUntil(() => rec.Has("state DAQS_RUNNING"));
                    // A second StartRun while running is refused with ErrAlreadyRunning in its
                    // HRESULT form, and the connection reports not ready.
                    var ex = Assert.Throws<COMException>(() => daq.StartRun(hConn, (IChipset)assay.Chipset, dataFile, true, ""));
                    Assert.Equal(unchecked((int)0x80040000) | (int)DAQ_ERROR_CODES.ErrAlreadyRunning, ex.ErrorCode);
                    Assert.False(((IDAQInstrumentState)daq).GetReadyState(hConn));

                    // Stopping goes through run-stopping to aborted, marks the chip's data status
                    // aborted and never reaches completed; the aborted state stays until
                    // ResetRunState brings the connection back online.
                    daq.StopRun(hConn);
                    ui.PumpUntil(() => rec.Has("state DAQS_ABORTED"));
                    Assert.True(rec.Has("state DAQS_RUN_STOPPING"));
                    Assert.Equal(DescriptionConstant.itDATA_STATUS_ABORTED, assay.Chipset.Chips.First().DataStatus.Description);
                    Assert.False(rec.Has("state DAQS_COMPLETED"));
                    Assert.Equal(DAQS_RUN_STATE.DAQS_ABORTED, ((IDAQInstrumentState)daq).GetRunState(hConn));
                    ((IDAQInstrumentState)daq).ResetRunState(hConn);
                    Assert.Equal(DAQS_RUN_STATE.DAQS_ONLINE, ((IDAQInstrumentState)daq).GetRunState(hConn));
                }
            }
            finally { File.Delete(dataFile); }
        }
    }

    public class AuditTrailTests
    {
        [Fact]
        public void ChangesOfATransactionBeforeAndAfterItsCommit()
        {
            string file = Path.Combine(Path.GetTempPath(), "Interop.Tests.dc" + Guid.NewGuid().ToString("N") + ".xad");
            // A minimal container with one chip, file and sample is written and opened, and the
            // file is deleted right after Open; the test never reads it again.
            File.WriteAllText(file, "<DataContainer><Chipset><Chips><Chip Key='1'><Files><DataFile Key='1'><Samples><Sample Key='1' Name='Sample 1'/></Samples></DataFile></Files></Chip></Chips></Chipset></DataContainer>");
            var dc = new VespucciDC();
            dc.Open(file);
            File.Delete(file);
            DCVersionInfo info = new DCVersionInfo();

            // Before any transaction, GetChanges for id 3 throws the no-transaction code, compared
            // here as the bare enum value.
            var none = Assert.Throws<COMException>(() => info.GetChanges(dc, 3));
            Assert.Equal((int)AUDIT_TRAIL_UTILS_ERROR_CODES.ERR_AUDIT_TRAIL_UTILS_NO_TRANSACTION_EXISTS, none.ErrorCode);

            // Inside transaction 3, the rename shows up in GetChanges.
            dc.BeginTransaction(3, true);
            Sample sample = dc.Chipset.Chips.First().Files.First().Samples.ItemAt(0);
            sample.Name = "Renamed sample";
            Assert.Contains("Renamed sample", info.GetChanges(dc, 3).xml);

            var signature = new Interop.msxml4.DOMDocument40Class();
            signature.loadXML("<Signature User=\"tester\" Meaning=\"Approved\"/>");
            // Committing with a signature document ends the transaction: GetChanges for id 3
            // throws again, the audit trail holds entry 3 with the new name as New, and the
            // signature log holds the signer's user.
            dc.CommitTransaction(3, signature);
            Assert.Throws<COMException>(() => info.GetChanges(dc, 3));
            var trail = new XmlDocument();
            trail.LoadXml(info.GetAuditTrail(dc, DC_TYPE.DC_TYPE_VESPUCCI_DC).xml);
            Assert.Equal("Renamed sample", trail.SelectSingleNode("/AuditTrail/Entry[@Id='3']/Change/@New").Value);
            var log = new XmlDocument();
            log.LoadXml(info.GetSignatureLog(dc, DC_TYPE.DC_TYPE_VESPUCCI_DC).xml);
            Assert.Equal("tester", log.SelectSingleNode("/SignatureLog/Entry/Signature/@User").Value);
        }

        /// <summary>005's logbook: the system log through SDALVersionInfo, filtered with 005's own XPath.</summary>
        [Fact]
        public void SystemLogComesFromTheSystemDataFolder()
        {
            // A unique temporary folder holds the system data file and the event log; the finally
            // block deletes it with its contents.
            string folder = Path.Combine(Path.GetTempPath(), "Interop.Tests.sdal" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            try
            {
                var sdal = new Interop.SystemDataAccess.SDALayer(Path.Combine(folder, "SystemData.xml"));
                new Interop.AgtLogObject.EventLog(folder, "tester").AddLogItem("Instrument online");
                SDALVersionInfo objSdal = new SDALVersionInfo();
                // Before Initialize, GetSystemLog throws the not-initialized code.
                var notInitialized = Assert.Throws<COMException>(() => ((ISDALVersionInfo)objSdal).GetSystemLog());
                Assert.Equal((int)AUDIT_TRAIL_UTILS_ERROR_CODES.ERR_AUDIT_TRAIL_UTILS_NOT_INITIALIZED_WITH_SDAL, notInitialized.ErrorCode);

                ((ISDALVersionInfo)objSdal).Initialize(sdal);
                // GetSystemLog returns a node, and the query runs on that node's owner document.
                var log = (Interop.msxml4.DOMDocument40)((ISDALVersionInfo)objSdal).GetSystemLog().ownerDocument;
                log.setProperty("SelectionLanguage", "XPath");
                // Binds the agl prefix that the query below uses, so that selectNodes can resolve
                // it.
                log.setProperty("SelectionNamespaces", "xmlns:agl='http://www.agilent.com/SharedComponents/SCAppServices/AgileLog'");
                var events = log.selectNodes("/agl:AgileLogbook/Events/Event");
                // Exactly one event must be logged, and its XML must contain the added item's
                // text.
                Assert.Contains("Instrument online", events.Cast<Interop.msxml4.IXMLDOMNode>().Single().xml);
            }
            finally { Directory.Delete(folder, true); }
        }
    }
}
