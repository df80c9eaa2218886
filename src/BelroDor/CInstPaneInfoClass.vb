Option Strict Off
Option Explicit On

''' <summary>
''' One instrument pane of the context: its port, connection, assay, data file and run flags.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)> _
Public Class CInstPaneInfoClass
    Implements Interfaces.CInstPaneInfo

    ''' <summary>
    ''' The show flag most recently passed to the acquisition server by StartReaderUI; Reset clears
    ''' it and IsReaderUIVisible reports it.
    ''' </summary>
    Private m_blnReaderUIVisible As Boolean

    Public Property ConnectionHandle As Integer Implements Interfaces.CInstPaneInfo.ConnectionHandle
    Public Property Port As Integer Implements Interfaces.CInstPaneInfo.Port
    Public Property LastClickedTab As Integer Implements Interfaces.CInstPaneInfo.LastClickedTab
    Public Property IAssayPtr As Interop.AgtAssayManagement.Assay Implements Interfaces.CInstPaneInfo.IAssayPtr
    ''' <summary>
    ''' The string properties start as empty strings rather than Nothing, and Reset returns DataFile
    ''' and DownloadedFW to that empty state.
    ''' </summary>
    Public Property AssayFile As String = "" Implements Interfaces.CInstPaneInfo.AssayFile
    Public Property DataFile As String = "" Implements Interfaces.CInstPaneInfo.DataFile
    Public Property DownloadedFW As String = "" Implements Interfaces.CInstPaneInfo.DownloadedFW
    Public Property FilePrefix As String = "" Implements Interfaces.CInstPaneInfo.FilePrefix
    Public Property CustomDir As String = "" Implements Interfaces.CInstPaneInfo.CustomDir
    Public Property IsCustomDataPath As Boolean Implements Interfaces.CInstPaneInfo.IsCustomDataPath
    Public Property IsOnGoingInstRun As Boolean Implements Interfaces.CInstPaneInfo.IsOnGoingInstRun
    Public Property FilePrefixModified As Boolean Implements Interfaces.CInstPaneInfo.FilePrefixModified
    Public Property ChipSummaryWasChanged As Boolean Implements Interfaces.CInstPaneInfo.ChipSummaryWasChanged

    ''' <summary>
    ''' Each pane gets its own EventState; Reset replaces the object rather than clearing its
    ''' fields, so a reference taken earlier keeps the old values.
    ''' </summary>
    Public Property ContextBarEventState As New EventState
    Public Property TreeNode As DevExpress.XtraTreeList.Nodes.TreeListNode
    Public Property ErrorAcknowledgeRequired As Boolean
    Public Property IsManualStopRun As Boolean
    Public Property IsOnGoingDiagRun As Boolean
    Public Property IsDefaultConnEstablished As Boolean
    Public Property DefaultPort As Integer
    Public Property DefaultAssay As String = ""
    Public Property DiagDC As Object
    Friend Property BoardCmd As enumBoardCmds
    Public Property AssayHasChanged As Boolean
    Public Property vntDummy As Object

    ''' <summary>The acquisition server that StartReaderUI asks to show the reader's status.</summary>
    Friend Property DAQ As Interop.DataAcqServer.IDAQInstrumentControl

    ''' <summary>
    ''' Clears the connection and its run state; the tree node, the port and the assay stay.
    ''' </summary>
    Public Sub Reset() Implements Interfaces.CInstPaneInfo.Reset
        ' With the handle at NO_CONNECTION, StartReaderUI returns without calling the server until
        ' a new handle is assigned.
        ConnectionHandle = NO_CONNECTION
        DataFile = ""
        DownloadedFW = ""
        IsOnGoingInstRun = False
        IsOnGoingDiagRun = False
        IsManualStopRun = False
        ErrorAcknowledgeRequired = False
        m_blnReaderUIVisible = False
        ContextBarEventState = New EventState
    End Sub

    Public Sub StartReaderUI(ByRef hWnd As Integer, ByRef blnShow As Boolean) Implements Interfaces.CInstPaneInfo.StartReaderUI
        ' Or evaluates both operands; a missing server or no connection skips the call and leaves
        ' the visibility flag as it was.
        If DAQ Is Nothing Or ConnectionHandle = NO_CONNECTION Then Exit Sub
        DAQ.ShowReaderStatus(ConnectionHandle, hWnd, blnShow)
        ' This runs only after ShowReaderStatus returns, so if that call throws, the flag keeps
        ' its previous value.
        m_blnReaderUIVisible = blnShow
    End Sub

    ''' <summary>
    ''' This is the state last requested through StartReaderUI, not one read back from the server.
    ''' </summary>
    Public ReadOnly Property IsReaderUIVisible As Boolean Implements Interfaces.CInstPaneInfo.IsReaderUIVisible
        Get
            Return m_blnReaderUIVisible
        End Get
    End Property
End Class
