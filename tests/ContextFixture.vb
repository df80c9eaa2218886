Imports DevExpress.XtraTreeList
Imports Interop.AgtUIFramework

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The set-up and helpers that the context tests share (linked into each context's test project): each
''' test works in its own folder with its own settings file; the shell stand-in creates the context by
''' its ProgId, enters it and sends it menu commands and events; dialogs take their answers from the
''' answer queue.
''' </summary>
Public MustInherit Class ContextFixture
    Implements IDisposable

    Protected ReadOnly ProgId As String
    Protected ReadOnly folder As String
    Protected shell As Host.Shell
    Protected context As IAgtUIContext
    Private ReadOnly exitAnswers() As String

    ''' <summary>exitAnswers answer the dialogs that the context may show when the shell closes.</summary>
    Protected Sub New(ByVal progId As String, ByVal folderPrefix As String, ByVal ParamArray exitAnswers() As String)
        Me.ProgId = progId
        Me.exitAnswers = exitAnswers
        folder = Path.Combine(Path.GetTempPath(), folderPrefix & "-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Environment.SetEnvironmentVariable("AGT_SETTINGS", Path.Combine(folder, "Settings.ini"))
        Stubs.AnswerQueue.Clear()
        shell = New Host.Shell()
        shell.Registry.SetValue("ExportPath", Path.Combine(folder, "Export"))
        shell.Registry.SetValue("PDFDir", Path.Combine(folder, "Reports"))
    End Sub

    ''' <summary>Creates the context by its ProgId, as the shell's LoadContexts does, and enters it.</summary>
    Protected Sub Start(Optional ByVal secure As Boolean = False)
        shell.Registry.SetValue("SecureMode", If(secure, "1", "0"))
        shell.Form.Show()
        context = CType(CreateObject(ProgId), IAgtUIContext)
        Assert.True(shell.SwitchTo(shell.AddContext(ProgId, context)))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each answer As String In exitAnswers
            Stubs.AnswerQueue.Enqueue(answer)
        Next
        shell.Form.Close()
        ' Mono refuses the close after a refused focus change (a failed validation); the window goes anyway.
        If Not shell.Form.IsDisposed Then shell.Form.Dispose()
        Stubs.AnswerQueue.Clear()
        Environment.SetEnvironmentVariable("AGT_SETTINGS", Nothing)
        Directory.Delete(folder, True)
    End Sub

    ''' <summary>A copy of the chip data file that ships in the install folder.</summary>
    Protected Function CopyData(ByVal name As String) As String
        Return CopyShipped("*.xad", name)
    End Function

    ''' <summary>A copy of the assay that ships in the install folder.</summary>
    Protected Function CopyAssay(ByVal name As String) As String
        Return CopyShipped("*.xsy", name)
    End Function

    Protected Function CopyShipped(ByVal pattern As String, ByVal name As String) As String
        Dim source As String = Directory.GetFiles(Path.Combine(shell.Setting("InstallDirectory"), "Assays"), pattern).OrderBy(Function(f) f).First()
        Dim target As String = Path.Combine(folder, name)
        File.Copy(source, target)
        Return target
    End Function

    Protected Function Send(ByVal eventId As Integer, ByVal ParamArray args() As Object) As Array
        Return shell.SendToCurrent(eventId, args)
    End Function

    ''' <summary>An event whose answer the context writes into args(0).</summary>
    Protected Function Query(ByVal eventId As Integer) As Object
        Return Send(eventId, New Object() {Nothing}).GetValue(0)
    End Function

    Protected Function OpenFiles() As String()
        Dim args As Array = Send(2008, Nothing, Nothing)
        Return If(args.GetValue(0) Is Nothing, New String() {}, CType(args.GetValue(0), Array).Cast(Of Object)().Select(Function(o) CStr(o)).ToArray())
    End Function

    Protected Function CurrentAssay() As Object
        Return Query(2012)
    End Function

    Protected Function IsDirty() As Boolean
        Return CBool(Query(4005))
    End Function

    Protected Function Tree() As TreeList
        Return CType(context, Control).Controls.OfType(Of TreeList)().Single()
    End Function

    ''' <summary>The first sample of an open file, read late-bound as the UI components read it.</summary>
    Protected Shared Function FirstSample(ByVal assay As Object) As Object
        For Each sample As Object In assay.Chipset.Chips.First().Files.First().Samples
            Return sample
        Next
        Return Nothing
    End Function

    ''' <summary>The first sample's name as the file on disk holds it.</summary>
    Protected Shared Function SavedSampleName(ByVal fileName As String) As String
        Dim assay As New Interop.AgtAssayManagement.Assay()
        assay.Open(fileName, True)
        Try
            Return CStr(FirstSample(assay).Name)
        Finally
            assay.Close()
        End Try
    End Function

    Protected Sub Rename(ByVal newName As String)
        FirstSample(CurrentAssay()).Name = newName
    End Sub
End Class
