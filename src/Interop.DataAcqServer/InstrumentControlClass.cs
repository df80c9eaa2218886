/*
 * Presents the data-acquisition server as a COM-creatable class that lists IDAQInstrumentControl,
 * InstrumentControl, IDAQInstrumentState, IDAQInstrumentMonitor and the notify event interface.
 * Each method shown is a one-line pass-through: it hands its arguments to m_server in the same
 * order and lets that call write the out parameters directly. It casts any returned value to the
 * declared return type. Most methods are keyed by an int connection handle hConn, which is passed
 * on unchanged; InitConnection, InitConnection2, TryGoingOnline and Open take no handle. All
 * members are public virtual, so a derived class can override single calls.
 */
namespace Interop.DataAcqServer
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// ComSourceInterfaces names the event source interface as a double-null-terminated list. That
    /// is how _IDAQInstrumentControlNotify_Event is wired to connection points. ClassInterface is
    /// ClassInterfaceType.None, so callers reach members only through the implemented interfaces.
    /// FCanCreate lets the class be created with new.
    /// </summary>
    [ComSourceInterfaces("Interop.DataAcqServer._IDAQInstrumentControlNotify\0\0"), ClassInterface(ClassInterfaceType.None), Guid("1E5DA4B2-B398-11D6-8AE7-0050DA2EBF46"), TypeLibType(TypeLibTypeFlags.FCanCreate)]
    public partial class InstrumentControlClass : IDAQInstrumentControl, InstrumentControl, _IDAQInstrumentControlNotify_Event, IDAQInstrumentState, IDAQInstrumentMonitor
    {
        /// <summary>
        /// Connects without a handle argument. state and savedDataContainerFilename are passed as
        /// out arguments to m_server, so they hold exactly what that call writes. The value it
        /// returns is cast to int and handed back unchanged.
        /// </summary>
        public virtual int InitConnection([In, MarshalAs(UnmanagedType.BStr)] string requiredFirmware, [In, MarshalAs(UnmanagedType.BStr)] string firmwareFile, [In] bool forceFirmwareDownload, [In] bool softMode, [In, MarshalAs(UnmanagedType.Interface)] Interop.AgtDataContainer.IChipset pDC, [In] int clientProcessID, out DAQ_Initialization_State state, [MarshalAs(UnmanagedType.BStr)] out string savedDataContainerFilename) { return (int)m_server.InitConnection(requiredFirmware, firmwareFile, forceFirmwareDownload, softMode, pDC, clientProcessID, out state, out savedDataContainerFilename); }

        /// <summary>
        /// Passes only hConn on. Nothing is released or cleared in this class, so any teardown of
        /// the connection happens inside m_server.
        /// </summary>
        public virtual void TerminateConnection([In] int hConn) { m_server.TerminateConnection(hConn); }

        /// <summary>
        /// The two string arguments, dataContainerFilename and packetFile, sit on either side of
        /// downloadScript. Swapping same-typed arguments in the forwarding call would still
        /// compile, so keep the order identical to the signature.
        /// </summary>
        public virtual void StartRun([In] int hConn, [In, MarshalAs(UnmanagedType.Interface)] Interop.AgtDataContainer.IChipset pDC, [In, MarshalAs(UnmanagedType.BStr)] string dataContainerFilename, [In] bool downloadScript, [In, MarshalAs(UnmanagedType.BStr)] string packetFile) { m_server.StartRun(hConn, pDC, dataContainerFilename, downloadScript, packetFile); }

        /// <summary>
        /// Same shape as StartRun, without the data container filename and the script flag.
        /// </summary>
        public virtual void ExecuteScript([In] int hConn, [In, MarshalAs(UnmanagedType.Interface)] Interop.AgtDataContainer.IChipset pDC, [In, MarshalAs(UnmanagedType.BStr)] string packetFile) { m_server.ExecuteScript(hConn, pDC, packetFile); }

        public virtual void StopRun([In] int hConn) { m_server.StopRun(hConn); }

        public virtual void ShowReaderStatus([In] int hConn, [In] int hParentWnd, [In] bool show) { m_server.ShowReaderStatus(hConn, hParentWnd, show); }

        public virtual void DownloadFirmware([In] int hConn, [In, MarshalAs(UnmanagedType.BStr)] string firmwareFile) { m_server.DownloadFirmware(hConn, firmwareFile); }

        /// <summary>
        /// The returned object is cast to IChipset, and the return attribute marshals it to COM
        /// callers as an interface pointer.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual Interop.AgtDataContainer.IChipset GetDataContainer([In] int hConn) { return (Interop.AgtDataContainer.IChipset)m_server.GetDataContainer(hConn); }

        /// <summary>
        /// Like GetDataContainer, but the result is cast to the DAQBioReader type from the
        /// BioReader interop assembly.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual Interop.BioReader.DAQBioReader GetReader([In] int hConn) { return (Interop.BioReader.DAQBioReader)m_server.GetReader(hConn); }

        /// <summary>
        /// mode is an unrestricted int here; no range check happens before it reaches m_server.
        /// GetPacketMode below is the matching query for the same hConn.
        /// </summary>
        public virtual void SetPacketMode([In] int hConn, [In] int mode) { m_server.SetPacketMode(hConn, mode); }

        public virtual int GetPacketMode([In] int hConn) { return (int)m_server.GetPacketMode(hConn); }

        /// <summary>
        /// command is marshalled as a BSTR, and the bool answer from m_server is returned as is.
        /// </summary>
        public virtual bool SendCommand([In] int hConn, [In, MarshalAs(UnmanagedType.BStr)] string command) { return (bool)m_server.SendCommand(hConn, command); }

        /// <summary>
        /// Same inputs and outputs as InitConnection plus pEvents, a notify sink passed to m_server
        /// together with the connection request.
        /// </summary>
        public virtual int InitConnection2([In, MarshalAs(UnmanagedType.BStr)] string requiredFirmware, [In, MarshalAs(UnmanagedType.BStr)] string firmwareFile, [In] bool forceFirmwareDownload, [In] bool softMode, [In, MarshalAs(UnmanagedType.Interface)] Interop.AgtDataContainer.IChipset pDC, [In] int clientProcessID, [In, MarshalAs(UnmanagedType.Interface)] IDAQInstrumentControlNotify pEvents, out DAQ_Initialization_State state, [MarshalAs(UnmanagedType.BStr)] out string savedDataContainerFilename) { return (int)m_server.InitConnection2(requiredFirmware, firmwareFile, forceFirmwareDownload, softMode, pDC, clientProcessID, pEvents, out state, out savedDataContainerFilename); }

        /// <summary>
        /// Takes the same hConn and pEvents pair that Advice takes.
        /// </summary>
        public virtual void UnAdvise([In] int hConn, [In, MarshalAs(UnmanagedType.Interface)] IDAQInstrumentControlNotify pEvents) { m_server.UnAdvise(hConn, pEvents); }

        /// <summary>
        /// The only connect call that takes a commPort. Besides state and the saved filename, it
        /// also returns a reader through the ppReader out argument, which m_server writes directly.
        /// </summary>
        public virtual int TryGoingOnline([In, MarshalAs(UnmanagedType.BStr)] string requiredFirmware, [In, MarshalAs(UnmanagedType.BStr)] string firmwareFile, [In] bool forceFirmwareDownload, [In] int commPort, [In] int clientProcessID, [In] bool softMode, [In, MarshalAs(UnmanagedType.Interface)] IDAQInstrumentControlNotify pEvents, out DAQ_Initialization_State state, [MarshalAs(UnmanagedType.BStr)] out string savedDataContainerFilename, [MarshalAs(UnmanagedType.Interface)] out Interop.BioReader.DAQBioReader ppReader) { return (int)m_server.TryGoingOnline(requiredFirmware, firmwareFile, forceFirmwareDownload, commPort, clientProcessID, softMode, pEvents, out state, out savedDataContainerFilename, out ppReader); }

        /// <summary>
        /// The test and LedFocus starters here share one parameter shape (hConn, pDC,
        /// dataContainer, packetFile) and differ only in which m_server method they call.
        /// StartGenInstrumentTest adds a trailing command string.
        /// </summary>
        public virtual void StartTiltCorrectAutomaticTest([In] int hConn, [In, MarshalAs(UnmanagedType.Interface)] Interop.AgtDataContainer.IChipset pDC, [In, MarshalAs(UnmanagedType.BStr)] string dataContainer, [In, MarshalAs(UnmanagedType.BStr)] string packetFile) { m_server.StartTiltCorrectAutomaticTest(hConn, pDC, dataContainer, packetFile); }

        public virtual void StartOpticalDriveTest([In] int hConn, [In, MarshalAs(UnmanagedType.Interface)] Interop.AgtDataContainer.IChipset pDC, [In, MarshalAs(UnmanagedType.BStr)] string dataContainer, [In, MarshalAs(UnmanagedType.BStr)] string packetFile) { m_server.StartOpticalDriveTest(hConn, pDC, dataContainer, packetFile); }

        public virtual void StartOpticalPitchTest([In] int hConn, [In, MarshalAs(UnmanagedType.Interface)] Interop.AgtDataContainer.IChipset pDC, [In, MarshalAs(UnmanagedType.BStr)] string dataContainer, [In, MarshalAs(UnmanagedType.BStr)] string packetFile) { m_server.StartOpticalPitchTest(hConn, pDC, dataContainer, packetFile); }

        public virtual void StartLedFocus([In] int hConn, [In, MarshalAs(UnmanagedType.Interface)] Interop.AgtDataContainer.IChipset pDC, [In, MarshalAs(UnmanagedType.BStr)] string dataContainer, [In, MarshalAs(UnmanagedType.BStr)] string packetFile) { m_server.StartLedFocus(hConn, pDC, dataContainer, packetFile); }

        public virtual void StartGenInstrumentTest([In] int hConn, [In, MarshalAs(UnmanagedType.Interface)] Interop.AgtDataContainer.IChipset pDC, [In, MarshalAs(UnmanagedType.BStr)] string dataContainer, [In, MarshalAs(UnmanagedType.BStr)] string packetFile, [In, MarshalAs(UnmanagedType.BStr)] string command) { m_server.StartGenInstrumentTest(hConn, pDC, dataContainer, packetFile, command); }

        /// <summary>
        /// Hands pEvents for hConn to m_server; UnAdvise above takes the same pair.
        /// </summary>
        public virtual void Advice([In] int hConn, [In, MarshalAs(UnmanagedType.Interface)] IDAQInstrumentControlNotify pEvents) { m_server.Advice(hConn, pEvents); }

        /// <summary>
        /// lngRetVal is passed through as a plain int, with no check or mapping here.
        /// </summary>
        public virtual void UserInteractionReply([In] int hConn, [In] int lngRetVal) { m_server.UserInteractionReply(hConn, lngRetVal); }

        /// <summary>
        /// The get_/set_ pairs from here down to TryGoingOnlineTimeout expose per-connection
        /// settings as method pairs, because each one needs hConn as an argument. Every getter
        /// casts m_server's result to bool or int.
        /// </summary>
        public virtual bool get_IVCheckEnabled([In] int hConn) { return (bool)m_server.get_IVCheckEnabled(hConn); }

        public virtual void set_IVCheckEnabled([In] int hConn, [In] bool pVal) { m_server.set_IVCheckEnabled(hConn, pVal); }

        public virtual bool get_ChipDetectionEnabled([In] int hConn) { return (bool)m_server.get_ChipDetectionEnabled(hConn); }

        public virtual void set_ChipDetectionEnabled([In] int hConn, [In] bool pVal) { m_server.set_ChipDetectionEnabled(hConn, pVal); }

        public virtual bool get_StopRunOnError([In] int hConn) { return (bool)m_server.get_StopRunOnError(hConn); }

        public virtual void set_StopRunOnError([In] int hConn, [In] bool pVal) { m_server.set_StopRunOnError(hConn, pVal); }

        public virtual bool get_IgnoreAssayType([In] int hConn) { return (bool)m_server.get_IgnoreAssayType(hConn); }

        public virtual void set_IgnoreAssayType([In] int hConn, [In] bool pVal) { m_server.set_IgnoreAssayType(hConn, pVal); }

        public virtual bool get_WritePacketFile([In] int hConn) { return (bool)m_server.get_WritePacketFile(hConn); }

        public virtual void set_WritePacketFile([In] int hConn, [In] bool pVal) { m_server.set_WritePacketFile(hConn, pVal); }

        public virtual bool get_WaitForClientAcknowledgeOnError([In] int hConn) { return (bool)m_server.get_WaitForClientAcknowledgeOnError(hConn); }

        public virtual void set_WaitForClientAcknowledgeOnError([In] int hConn, [In] bool pVal) { m_server.set_WaitForClientAcknowledgeOnError(hConn, pVal); }

        /// <summary>
        /// The timeout is a plain int, with no unit or range applied in this class.
        /// </summary>
        public virtual int get_TryGoingOnlineTimeout([In] int hConn) { return (int)m_server.get_TryGoingOnlineTimeout(hConn); }

        public virtual void set_TryGoingOnlineTimeout([In] int hConn, [In] int pVal) { m_server.set_TryGoingOnlineTimeout(hConn, pVal); }

        /// <summary>
        /// The returned options object is cast to InstrumentOptions and marshalled to COM callers
        /// as an interface pointer.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual InstrumentOptions GetInstrumentOptions([In] int hConn) { return (InstrumentOptions)m_server.GetInstrumentOptions(hConn); }

        /// <summary>
        /// The parameter is named InstrumentOptions like its type. Inside this body the name refers
        /// to the argument, which is forwarded as is.
        /// </summary>
        public virtual void SetInstrumentOptions(int hConn, [In, MarshalAs(UnmanagedType.Interface)] InstrumentOptions InstrumentOptions) { m_server.SetInstrumentOptions(hConn, InstrumentOptions); }

        /// <summary>
        /// The methods from here through ResetErrorState implement IDAQInstrumentState. Their
        /// signatures and marshalling attributes mirror that interface, and where there is a return
        /// type, each casts m_server's result to it.
        /// </summary>
        public virtual DAQS_RUN_STATE GetRunState([In] int hConn) { return (DAQS_RUN_STATE)m_server.GetRunState(hConn); }

        public virtual DAQ_ACQUIRE_STATE GetDataAcquisitionState([In] int hConn) { return (DAQ_ACQUIRE_STATE)m_server.GetDataAcquisitionState(hConn); }

        public virtual bool GetReadyState([In] int hConn) { return (bool)m_server.GetReadyState(hConn); }

        /// <summary>
        /// m_server's call writes errorCode, errorLevel and pDescription, and the bool result is
        /// returned alongside them.
        /// </summary>
        public virtual bool GetErrorState([In] int hConn, out int errorCode, out int errorLevel, [MarshalAs(UnmanagedType.BStr)] out string pDescription) { return (bool)m_server.GetErrorState(hConn, out errorCode, out errorLevel, out pDescription); }

        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual string GetFirmwareVersion([In] int hConn) { return (string)m_server.GetFirmwareVersion(hConn); }

        /// <summary>
        /// The six string outs are forwarded by position. Because they share a type, a reordered
        /// argument list would still compile but would put values in the wrong outputs.
        /// </summary>
        public virtual void GetDetails([In] int hConn, [MarshalAs(UnmanagedType.BStr)] out string company, [MarshalAs(UnmanagedType.BStr)] out string firmwareVers, [MarshalAs(UnmanagedType.BStr)] out string clamShell, [MarshalAs(UnmanagedType.BStr)] out string serialNum, [MarshalAs(UnmanagedType.BStr)] out string instrumentName, [MarshalAs(UnmanagedType.BStr)] out string productId) { m_server.GetDetails(hConn, out company, out firmwareVers, out clamShell, out serialNum, out instrumentName, out productId); }

        public virtual void ResetRunState([In] int hConn) { m_server.ResetRunState(hConn); }

        public virtual void ResetErrorState([In] int hConn) { m_server.ResetErrorState(hConn); }

        /// <summary>
        /// Implements IDAQInstrumentMonitor.Open. m_server writes alreadyConnected, and the
        /// returned value is cast to int.
        /// </summary>
        public virtual int Open([In, MarshalAs(UnmanagedType.Interface)] Interop.AgtDataContainer.IChipset pCS, [In] int clientProcessID, [In, MarshalAs(UnmanagedType.Interface)] IDAQInstrumentControlNotify pEvents, out bool alreadyConnected) { return (int)m_server.Open(pCS, clientProcessID, pEvents, out alreadyConnected); }

        /// <summary>
        /// Replaces the data container for hConn. It takes IAgtVespucciDC, not the IChipset
        /// used by the other methods.
        /// </summary>
        public virtual void SetDC([In] int hConn, [In, MarshalAs(UnmanagedType.Interface)] Interop.AgtDataContainer.IAgtVespucciDC pDC) { m_server.SetDC(hConn, pDC); }
    }
}
