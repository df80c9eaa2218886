Option Strict On
Option Explicit On

''' <summary>
''' One frame of the recovery dialog: the interrupted run's data file, port and serial number, the
''' reader's run progress and a Stop button that raises StopRun.
''' </summary>
Public Class RecoveryControl
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Raised with the frame itself as sender and the button's click arguments, so a listener can
    ''' tell which frame's Stop was pressed.
    ''' </summary>
    Public Event StopRun(ByVal Sender As Object, ByVal e As EventArgs)

    ''' <summary>
    ''' Controls sit on an 8-pixel margin and share a right edge at 433: 8 + 425 here, 216 + 217 for
    ''' the serial number and 352 + 81 for Stop. AutoEllipsis cuts a long path to fit 425 pixels.
    ''' </summary>
    Private ReadOnly lblDataFile As New Label With {.Location = New Point(8, 8), .Size = New Size(425, 16), .AutoEllipsis = True}
    Private ReadOnly lblPort As New Label With {.Location = New Point(8, 28), .Size = New Size(200, 16)}
    Private ReadOnly lblSerialNo As New Label With {.Location = New Point(216, 28), .Size = New Size(217, 16)}
    ''' <summary>
    ''' Ends at 344, leaving an 8-pixel gap before Stop at 352.
    ''' </summary>
    Private ReadOnly ctrlProgress As New ProgressBarControl With {.Location = New Point(8, 52), .Size = New Size(336, 24)}
    ''' <summary>
    ''' Starts disabled, so Stop does nothing until a caller sets EnableStopButton to True.
    ''' WithEvents lets cmdStop_Click attach through Handles.
    ''' </summary>
    Private WithEvents cmdStop As New Button With {.Text = "Stop", .Location = New Point(352, 52), .Size = New Size(81, 25), .Enabled = False}

    Public Sub New()
        MyBase.New()
        ' Width 441 is the shared right edge of 433 plus the 8-pixel margin.
        Me.Size = New Size(441, 105)
        Me.Controls.AddRange(New Control() {lblDataFile, lblPort, lblSerialNo, ctrlProgress, cmdStop})
    End Sub

    ''' <summary>
    ''' Without a reader (a demo entry, or the server crashed) there is no progress to show.
    ''' </summary>
    Public Sub Init(ByVal reader As Interop.BioReader.DAQBioReader, ByVal blnDAQcrashed As Boolean)
        ' The bar shows only with a reader and no crash. A reader with blnDAQcrashed True hides
        ' the bar and skips Init, so Init never receives Nothing.
        ctrlProgress.ShowProgressBar = (reader IsNot Nothing) And Not blnDAQcrashed
        If reader IsNot Nothing And Not blnDAQcrashed Then ctrlProgress.Init(reader)
    End Sub

    Public WriteOnly Property DataFileLabel As String
        Set(ByVal value As String)
            ' A Nothing value concatenates as empty, leaving just the prefix.
            lblDataFile.Text = "Data file: " & value
        End Set
    End Property

    Public WriteOnly Property PortLabel As String
        Set(ByVal value As String)
            lblPort.Text = "Port: " & value
        End Set
    End Property

    Public WriteOnly Property SerialNoLabel As String
        Set(ByVal value As String)
            lblSerialNo.Text = "Serial#: " & value
        End Set
    End Property

    Public Property EnableStopButton As Boolean
        Get
            Return cmdStop.Enabled
        End Get
        Set(ByVal value As Boolean)
            cmdStop.Enabled = value
        End Set
    End Property

    Private Sub cmdStop_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdStop.Click
        RaiseEvent StopRun(Me, e)
    End Sub
End Class

''' <summary>
''' The recovery dialog's frames as a control array: frame 0 from the designer, the others loaded.
''' </summary>
Public Class ctrlRecoveryArray
    Inherits Microsoft.VisualBasic.Compatibility.VB6.BaseControlArray

    Public Event StopRun(ByVal Sender As Object, ByVal e As EventArgs)

    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyBase.New(Container)
    End Sub

    Default Public Shadows ReadOnly Property Item(ByVal Index As Short) As RecoveryControl
        Get
            ' The cast holds because the base array creates each element from
            ' GetControlInstanceType, which names RecoveryControl.
            Return CType(MyBase.Item(Index), RecoveryControl)
        End Get
    End Property

    Protected Overrides Function GetControlInstanceType() As Type
        Return GetType(RecoveryControl)
    End Function

    Protected Overrides Sub HookUpControlEvents(ByVal o As Object)
        ' Each frame's StopRun is forwarded to the array's own StopRun, so one handler on the
        ' array hears Stop from every frame.
        AddHandler CType(o, RecoveryControl).StopRun, AddressOf OnStopRun
    End Sub

    Private Sub OnStopRun(ByVal Sender As Object, ByVal e As EventArgs)
        ' Sender stays the frame that raised the event, not the array.
        RaiseEvent StopRun(Sender, e)
    End Sub
End Class
