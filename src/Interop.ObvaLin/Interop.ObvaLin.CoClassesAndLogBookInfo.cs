namespace Interop.ObvaLin
{
    using System;
    using System.Runtime.InteropServices;
    using Interop.msxml4;

    /// <summary>The coclass interface: VB's New DCVersionInfo creates DCVersionInfoClass.</summary>
    [ComImport, Guid("916A43D6-5313-437B-B5E7-DD8A111B2952"), CoClass(typeof(DCVersionInfoClass))]
    public interface DCVersionInfo : IDCVersionInfo
    {
    }

    /// <summary>The coclass interface: VB's New SDALVersionInfo creates SDALVersionInfoClass.</summary>
    [ComImport, Guid("B1263E8D-405D-4CAD-84BE-31C78A2B89F4"), CoClass(typeof(SDALVersionInfoClass))]
    public interface SDALVersionInfo : ISDALVersionInfo
    {
    }

    /// <summary>
    /// The audit-trail utilities stand-in, created by its ProgId (there is no COM here); every member
    /// of the two classes forwards to it.
    /// </summary>
    public partial class DCVersionInfoClass
    {
        private readonly dynamic m_utils = Microsoft.VisualBasic.Interaction.CreateObject("AgtAuditTrailUtils.DCVersionInfo", "");
    }

    public partial class SDALVersionInfoClass
    {
        private readonly dynamic m_utils = Microsoft.VisualBasic.Interaction.CreateObject("AgtAuditTrailUtils.SDALVersionInfo", "");
    }

    /// <summary>
    /// What the logbook UI component ("agtuicomplogbook.agtlogbook") is sent to show: its help file
    /// and, each with a caption and a help id, the run or system log, the audit trail and the
    /// signature log.
    /// </summary>
    [ComImport, Guid("5B6C7A2E-0D1E-4E1B-9C55-7ABCE3B719D9"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface IAgtUICompLogBookInfo
    {
        [DispId(1)] string HelpFile { get; set; }
        [DispId(2)] void SetRunOrSystemLog(string name, int helpId, IXMLDOMNode log);
        [DispId(3)] void SetAuditTrail(string name, int helpId, IXMLDOMNode log);
        [DispId(4)] void SetSignatureLog(string name, int helpId, IXMLDOMNode log);
    }

    [ComImport, Guid("5B6C7A2E-0D1E-4E1B-9C55-7ABCE3B719D9"), CoClass(typeof(AgtUICompLogBookInfoClass))]
    public interface AgtUICompLogBookInfo : IAgtUICompLogBookInfo, _IAgtUICompLogBookInfoEvents_Event
    {
    }

    [ClassInterface(ClassInterfaceType.None)]
    public class AgtUICompLogBookInfoClass : AgtUICompLogBookInfo
    {
        /// <summary>One log that the component shows: its caption, help id and XML.</summary>
        public class Log
        {
            public string Name;
            public int HelpId;
            public IXMLDOMNode Node;
        }

        public virtual string HelpFile { get; set; }
        public Log RunOrSystemLog { get; private set; }
        public Log AuditTrail { get; private set; }
        public Log SignatureLog { get; private set; }

        public virtual void SetRunOrSystemLog(string name, int helpId, IXMLDOMNode log) { RunOrSystemLog = new Log { Name = name, HelpId = helpId, Node = log }; }
        public virtual void SetAuditTrail(string name, int helpId, IXMLDOMNode log) { AuditTrail = new Log { Name = name, HelpId = helpId, Node = log }; }
        public virtual void SetSignatureLog(string name, int helpId, IXMLDOMNode log) { SignatureLog = new Log { Name = name, HelpId = helpId, Node = log }; }
    }

    /// <summary>The logbook info's source interface (IID from the provider's bytes); the code raises no event on it.</summary>
    [ComImport, Guid("7ABCE3B7-19D9-4E67-992C-185050BBBE32"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType(TypeLibTypeFlags.FDispatchable)]
    public interface _IAgtUICompLogBookInfoEvents
    {
    }

    [ComEventInterface(typeof(_IAgtUICompLogBookInfoEvents), typeof(_IAgtUICompLogBookInfoEvents_EventProvider)), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface _IAgtUICompLogBookInfoEvents_Event
    {
    }
}
