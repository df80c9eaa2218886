Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Nodes
Imports Interop.AgtUIFramework

''' <summary>
''' The Data context's jobs, driven through the shell stand-in as the program joins them (the shared
''' set-up in ContextFixture), on copies of the shipped chip data file.
''' </summary>
Public Class DataContextTests
    Inherits FileContextTests

    ' Files a test left changed are rolled back in the close dialog at exit.
    Public Sub New()
        MyBase.New("ZennoFen.CtrlDataContext", "zennofen", ".xad", "No")
    End Sub

    ''' <summary>
    ''' Runs the command, then lets queued window messages run once so that the handlers the command
    ''' posted finish before the test asserts; there is no sleep loop here.
    ''' </summary>
    Protected Overrides Sub Menu(ByVal id As Integer, ByVal ParamArray args() As Object)
        shell.MenuCommand(id, args)
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' File nodes hang under this first top-level node, so Root().Nodes(0) is the first opened file
    ''' and Root().Nodes(0).Nodes(k) are that file's rows.
    ''' </summary>
    Private Function Root() As TreeListNode
        Return Tree().Nodes(0)
    End Function

    ''' <summary>A click on the node at that path of child indexes (0 = the root), as the user clicks it.</summary>
    Private Sub Click(ByVal ParamArray path() As Integer)
        ' Each index picks a child of the node the previous index picked. Click(0, 0, 2) takes the
        ' root, then its first child (the first file), then that file's third row, which is its
        ' second sample because row 0 is "All Samples".
        Dim view As TreeView = Tree()
        Dim nodes As TreeNodeCollection = view.Nodes
        ' With an empty path no index runs, target stays Nothing and the assignment below clears
        ' the selection.
        Dim target As TreeNode = Nothing
        For Each index As Integer In path
            target = nodes(index)
            nodes = target.Nodes
        Next
        ' Setting the selection raises the tree's own selection handling, as a mouse click would;
        ' DoEvents lets the component that the selection invokes come up before the caller
        ' asserts.
        view.SelectedNode = target
        Application.DoEvents()
    End Sub

    Private Function LastInvoked() As Host.Shell.Invocation
        ' Invocations with an empty ProgId only clear the body, so they are skipped. Last throws
        ' if nothing named a component yet.
        Return shell.Invocations.Last(Function(i) Not String.IsNullOrEmpty(i.ProgId))
    End Function

    ' ---- 1. open ----

    <Fact>
    Public Sub ANamedFileOpensWithItsSamplesAndHeadsTheRecentList()
        Dim dataFile As String = CopyData("open.xad")
        Start()
        ' The shell's command line sends menu 13001 with the path; the other tests pass the same
        ' id and path through Menu.
        shell.Execute("menu 13001 " & dataFile)

        Assert.Equal({dataFile}, OpenFiles())
        Dim fileNode As TreeListNode = Root().Nodes(0)
        Assert.Equal("open.xad", CStr(fileNode(0)))
        Assert.Equal("All Samples", CStr(fileNode.Nodes(0)(0)))
        Dim count As Integer = 0
        ' Row 0 of the file node is "All Samples", so the k-th sample of the first chip's first
        ' file must sit in row k. Its second column holds the sample's Index.
        For Each sample As Object In CurrentAssay().Chipset.Chips.First().Files.First().Samples
            count += 1
            Assert.Equal(CInt(sample.Index), CInt(fileNode.Nodes(count)(1)))
        Next
        ' Without this check an empty sample list would let the loop above pass unchecked.
        Assert.True(count > 0)
        Assert.Equal(dataFile, shell.Setting("RecentFile1"))
        ' The Recent Files command (37) shows the file it reopens as its tooltip.
        Assert.Equal(dataFile, shell.Menu.ToolTipText(37))
        ' The analysis ran while the file opened and was reported to the framework as finished.
        Assert.True(CBool(CType(shell.FrameworkUpdates.Last(Function(u) u.Key = AgtUIFrameworkCommand.Command_SetAnalysisStatus).Value, Array).GetValue(0)))
    End Sub

    <Fact>
    Public Sub OpenTakesTheFileChosenInTheDialogAndRemembersItsFolder()
        Dim dataFile As String = CopyData("dialog.xad")
        Start()
        ' The queued path is the answer of the open dialog that menu 8 shows.
        Stubs.AnswerQueue.Enqueue(dataFile)
        Menu(8)

        Assert.Equal({dataFile}, OpenFiles())
        ' Only the folder of the chosen file is remembered, not the file itself.
        Assert.Equal(folder, shell.Setting("OpenFilePath"))
    End Sub

    <Fact>
    Public Sub AnOpenFileAndAFileOfAnotherKindAreRefused()
        Dim dataFile As String = CopyData("twice.xad")
        Dim other As String = CopyData("other.txt")
        Start()
        Menu(13001, dataFile)

        ' Each refusal shows a message box that takes one queued "OK". The empty queue at the end
        ' proves that both the second open and the other kind of file were refused with a box.
        Stubs.AnswerQueue.Enqueue("OK")
        Menu(13001, dataFile)
        Stubs.AnswerQueue.Enqueue("OK")
        Menu(13001, other)

        Assert.False(Stubs.AnswerQueue.TryDequeue(Nothing))
        Assert.Equal({dataFile}, OpenFiles())
    End Sub

    <Fact>
    Public Sub AFileChangedOutsideTheProgramIsRefused()
        Dim dataFile As String = CopyData("changed.xad")
        ' Opening and saving through the assay library, and then editing the text by hand, gives a
        ' file whose content the library did not write itself; the open must refuse it.
        Dim assay As New Interop.AgtAssayManagement.Assay()
        assay.Open(dataFile)
        assay.Save()
        assay.Close()
        File.WriteAllText(dataFile, File.ReadAllText(dataFile).Replace("Sample 1", "Sample X"))
        Start()

        Stubs.AnswerQueue.Enqueue("OK")
        Menu(13001, dataFile)

        Assert.False(Stubs.AnswerQueue.TryDequeue(Nothing))
        Assert.Empty(OpenFiles())
    End Sub

    <Fact>
    Public Sub AFileLockedByAnotherProgramOpensReadOnlyWhenTheUserAgrees()
        Dim dataFile As String = CopyData("locked.xad")
        Start()
        ' FileShare.Read lets the context read the file but not write it, so the open sees the
        ' file as locked while this stream is held. "No" declines the read-only open, and "Yes"
        ' accepts it.
        Using New FileStream(dataFile, FileMode.Open, FileAccess.Read, FileShare.Read)
            Stubs.AnswerQueue.Enqueue("No")
            Menu(13001, dataFile)
            Assert.Empty(OpenFiles())

            Stubs.AnswerQueue.Enqueue("Yes")
            Menu(13001, dataFile)
        End Using

        Assert.Equal({dataFile}, OpenFiles())
        Assert.True(CBool(CurrentAssay().ReadOnlyMode))
    End Sub

    <Fact>
    Public Sub FilesDroppedOnTheTreeOpen()
        Dim first As String = CopyData("drop1.xad")
        Dim second As String = CopyData("drop2.xad")
        Start()
        Dim data As New DataObject(DataFormats.FileDrop, New String() {first, second})
        ' OnDragDrop is protected, so it is invoked by reflection. The files open in the order of
        ' the dropped array.
        Dim onDragDrop As Reflection.MethodInfo = GetType(Control).GetMethod("OnDragDrop", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)

        onDragDrop.Invoke(Tree(), New Object() {New DragEventArgs(data, 0, 0, 0, DragDropEffects.Move, DragDropEffects.Move)})

        Assert.Equal({first, second}, OpenFiles())
    End Sub

    ' ---- 2. the tree ----

    <Fact>
    Public Sub EachNodeInvokesItsComponent()
        Dim dataFile As String = CopyData("nodes.xad")
        Start()
        Menu(13001, dataFile)

        Click(0)
        Dim help As Host.Shell.Invocation = LastInvoked()
        Assert.Equal("gartevia.agtdisplayhtml", help.ProgId)
        ' The event arrays are one-based, as the Data context builds them, so their single entry
        ' is at index 1. Event 3024 carries the help page's path.
        Assert.Equal(3024, CInt(CType(help.Events, Array).GetValue(1)))
        Assert.EndsWith("Data_Context_Help_Page.htm", CStr(CType(CType(help.EventParams, Array).GetValue(1), Array).GetValue(0)))

        Click(0, 0)
        Assert.Equal("agtuicompchipsummary.agtchipsummary", LastInvoked().ProgId)

        ' Counting the invocations first lets the check below look only at those the sample click
        ' caused.
        Dim before As Integer = shell.Invocations.Count
        Click(0, 0, 2)
        Assert.Equal("agtuicompelectropherogram.agtuicompepg", LastInvoked().ProgId)
        ' A sample view is invoked once, with its sample key and display mode.
        Assert.Single(shell.Invocations.Skip(before), Function(i) i.ProgId = "agtuicompelectropherogram.agtuicompepg")
        ' Only the invocation that carries events holds the sample key, so the others are passed
        ' over.
        Dim sampleView As Host.Shell.Invocation = shell.Invocations.Last(Function(i) i.ProgId = "agtuicompelectropherogram.agtuicompepg" AndAlso i.Events IsNot Nothing)
        ' The key handed to the sample view equals the sample Index shown in the clicked row's
        ' second column.
        Assert.Equal(CInt(Root().Nodes(0).Nodes(2)(1)), CInt(CType(CType(sampleView.EventParams, Array).GetValue(1), Array).GetValue(0)))
        Assert.Contains(shell.Invocations, Function(i) i.ProgId = "agtuicompchipimage.agtchipimage")
    End Sub

    <Fact>
    Public Sub TabCommandsSwitchTheComponentAndTellTheFramework()
        Dim dataFile As String = CopyData("tabs.xad")
        Start()
        Menu(13001, dataFile)

        Menu(455)
        Assert.Equal("agtuicompgelcontrol.agtuicompgel", LastInvoked().ProgId)
        ' The framework is told of the new tab through update 3, whose first value is the tab
        ' number as a Short.
        Assert.Equal(CShort(3), CShort(CType(shell.FrameworkUpdates.Last(Function(u) u.Key = 3).Value, Array).GetValue(0)))

        Menu(459)
        Assert.Equal("AgtUICompMethodProps.MethodPropsCtr", LastInvoked().ProgId)
        Assert.True(shell.Menu.Checked(459))

        ' Event 1 with 6 and then with 8 switches to the logbook and to the recorder, each invoked
        ' with its own component and parameters.
        Send(1, Nothing, 6)
        Dim logbook As Host.Shell.Invocation = LastInvoked()
        Assert.Equal("agtuicomplogbook.agtlogbook", logbook.ProgId)
        Assert.IsType(Of Interop.ObvaLin.AgtUICompLogBookInfoClass)(CType(CType(logbook.EventParams, Array).GetValue(1), Array).GetValue(0))

        Send(1, Nothing, 8)
        Dim recorder As Host.Shell.Invocation = LastInvoked()
        Assert.Equal("AgtUICompRecorder.AgtRecorder", recorder.ProgId)
        Assert.Equal(3010, CInt(CType(recorder.Events, Array).GetValue(1)))
    End Sub

    <Fact>
    Public Sub SelectingSeveralSamplesOverlaysThem()
        Dim dataFile As String = CopyData("overlay.xad")
        Start()
        Menu(13001, dataFile)
        Dim fileNode As TreeListNode = Root().Nodes(0)
        Click(0, 0, 1)

        ' Selecting a second sample adds it to the selection that the click made, which is what
        ' lets the samples overlay.
        fileNode.Nodes(2).Selected = True

        Assert.True(fileNode.Nodes(1).Selected)
        Assert.True(fileNode.Nodes(2).Selected)
    End Sub

    ' ---- 3. save ----

    <Fact>
    Public Sub SaveAsWritesTheNewFileAndTellsTheFrameworkOfTheNewName()
        Dim dataFile As String = CopyData("old.xad")
        Dim newFile As String = Path.Combine(folder, "new.xad")
        Start()
        Menu(13001, dataFile)
        Rename("Renamed")
        Stubs.AnswerQueue.Enqueue(newFile)

        ' Menu 10 is Save As: the renamed sample is written only to the new file, and the tree and
        ' the open-file list move to the new name.
        Menu(10)

        Assert.Equal({newFile}, OpenFiles())
        Assert.Equal("new.xad", CStr(Root().Nodes(0)(0)))
        Assert.Equal("Renamed", SavedSampleName(newFile))
        Assert.NotEqual("Renamed", SavedSampleName(dataFile))
        ' Update 1008 hands the framework the old name at index 0 and the new one at index 1.
        Dim renamed As Array = CType(shell.AppUpdates.Last(Function(u) u.Key = 1008).Value, Array)
        Assert.Equal({dataFile, newFile}, {CStr(renamed.GetValue(0)), CStr(renamed.GetValue(1))})
    End Sub

    <Fact>
    Public Sub SaveAsAnAssayFileWritesItAndHandsItToTheAssayContext()
        Dim dataFile As String = CopyData("source.xad")
        Dim assayFile As String = Path.Combine(folder, "made.xsy")
        Start()
        Menu(13001, dataFile)
        Stubs.AnswerQueue.Enqueue(assayFile)

        ' Choosing an assay extension writes an assay file but leaves the data file open. Update
        ' 1015 hands the new path to the Assay context.
        Menu(10)

        Assert.True(File.Exists(assayFile))
        Assert.Equal({dataFile}, OpenFiles())
        Assert.Equal(assayFile, CStr(CType(shell.AppUpdates.Last(Function(u) u.Key = 1015).Value, Array).GetValue(0)))
    End Sub

    <Fact>
    Public Sub ApproveSignsTheWorkflowLevelWithAPdfAndSavesANewVersion()
        Dim dataFile As String = CopyData("approve.xad")
        ' The empty Method element is replaced by a two-level workflow whose current level is L1;
        ' approving must move it to L2.
        File.WriteAllText(dataFile, File.ReadAllText(dataFile).Replace("<Method CurrentWorkflowLevelID="""" />",
            "<Method CurrentWorkflowLevelID=""L1""><Workflow><WorkflowLevels><WorkflowLevel Key=""L1"" ID=""L1"" Name=""Draft"" />" &
            "<WorkflowLevel Key=""L2"" ID=""L2"" Name=""Approved"" /></WorkflowLevels></Workflow></Method>"))
        Start(secure:=True)
        Menu(13001, dataFile)

        ' The signature answer holds user, password and meaning, separated by semicolons.
        Stubs.AnswerQueue.Enqueue(Environment.UserName & ";secret;approved")
        Menu(79)

        Dim saved As New Interop.AgtAssayManagement.Assay()
        saved.Open(dataFile, True)
        Assert.Equal("L2", saved.Chipset.Method.CurrentWorkflowLevelID)
        saved.Close()
        Assert.NotEmpty(Directory.GetFiles(Path.Combine(folder, "Reports"), "*.pdf"))
        ' The document state names the new level and a version number, since approving saves a new
        ' version.
        Assert.StartsWith("Approved (Version", shell.DocumentState)
    End Sub

    <Fact>
    Public Sub InSecureModeARefusedSignatureKeepsTheChangedFileSelected()
        Dim first As String = CopyData("signed1.xad")
        Dim second As String = CopyData("signed2.xad")
        Start(secure:=True)
        Menu(13001, first)
        Menu(13001, second)
        Click(0, 0)
        Rename("Unsigned")

        ' Moving the focus to the second file asks for a signature for the changed first file.
        ' Cancel refuses it, so the focus change is undone and the changes stay unsaved.
        Stubs.AnswerQueue.Enqueue("Cancel")
        Tree().FocusedNode = Root().Nodes(1)

        Assert.False(Stubs.AnswerQueue.TryDequeue(Nothing))
        ' Event 2011 returns the current file's path at index 0.
        Assert.Equal(first, CStr(Send(2011, New Object() {Nothing}).GetValue(0)))
        Assert.True(IsDirty())
    End Sub

    <Fact>
    Public Sub LeavingTheContextWithChangedFilesCanBeCancelled()
        Dim dataFile As String = CopyData("leave.xad")
        Start()
        Menu(13001, dataFile)
        Rename("Unsaved")
        ' The other context is only loaded here; leaving toward it is what asks about the unsaved
        ' changes.
        Dim other As Host.Shell.LoadedContext = shell.AddContext("AgtMethodContext.CtrMethodContext", CType(CreateObject("AgtMethodContext.CtrMethodContext"), IAgtUIContext))

        Stubs.AnswerQueue.Enqueue("Cancel")
        Assert.False(shell.SwitchTo(other))
        Assert.True(IsDirty())
        ' The context stays current: its tab commands still switch the view.
        Menu(455)
        Assert.Equal("agtuicompgelcontrol.agtuicompgel", LastInvoked().ProgId)

        ' No leaves the context and rolls the changes back.
        Stubs.AnswerQueue.Enqueue("No")
        Assert.True(shell.SwitchTo(other))
        ' The name shown for the first sample matches the one on disk, so the edit was rolled back
        ' and not saved.
        Assert.Equal(SavedSampleName(dataFile), CStr(FirstSample(Root().Nodes(0).Item(4)).Name))
    End Sub

    ' ---- 4. close ----

    <Fact>
    Public Sub CloseAsksToSaveAndNoDiscardsTheChanges()
        Dim dataFile As String = CopyData("close.xad")
        Start()
        Menu(13001, dataFile)
        Dim saved As String = SavedSampleName(dataFile)
        Rename("Discarded")

        ' "No" in the save prompt closes the file without writing, so the name on disk is
        ' unchanged.
        Stubs.AnswerQueue.Enqueue("No")
        Menu(15)

        Assert.Empty(OpenFiles())
        Assert.Equal(0, Root().Nodes.Count)
        Assert.Equal(saved, SavedSampleName(dataFile))
    End Sub

    ' ---- 5. print, export, import ----

    <Fact>
    Public Sub PrintWritesTheReportOfTheChosenFile()
        Dim dataFile As String = CopyData("print.xad")
        Dim report As String = Path.Combine(folder, "report.html")
        Start()
        Menu(13001, dataFile)

        Stubs.AnswerQueue.Enqueue(report)
        Menu(29)

        Assert.Contains("Sample 2", File.ReadAllText(report))
    End Sub

    <Fact>
    Public Sub ExportWritesTheSamplesIntoTheChosenFolder()
        Dim dataFile As String = CopyData("export.xad")
        Dim target As String = Path.Combine(folder, "exported")
        Start()
        Menu(13001, dataFile)

        Stubs.AnswerQueue.Enqueue(target)
        ' Menu 11 exports; the queued answer is the target folder, which receives CSV files.
        Menu(11)

        Assert.NotEmpty(Directory.GetFiles(target, "*.csv"))
    End Sub

    <Fact>
    Public Sub ImportWritesTheOlderFileAsADataFileAndOpensIt()
        Dim old As String = CopyData("older.cld")
        Dim imported As String = Path.Combine(folder, "imported.xad")
        Start()
        ' Import asks twice: first for the older file, then for where the converted data file
        ' goes.
        Stubs.AnswerQueue.Enqueue(old)
        Stubs.AnswerQueue.Enqueue(imported)

        Menu(49)

        Assert.True(File.Exists(imported))
        Assert.Equal({imported}, OpenFiles())
        Assert.Equal(folder, shell.Setting("ImportFilePath"))
    End Sub

    <Fact>
    Public Sub ExportToTheDatabaseExportsWithoutTheDialog()
        Dim dataFile As String = CopyData("db.xad")
        Start()
        Menu(13001, dataFile)

        ' Unlike menu 11, no answer is queued: the export writes to the Export folder under the
        ' test folder.
        Menu(54)

        Assert.NotEmpty(Directory.GetFiles(Path.Combine(folder, "Export"), "*.csv"))
    End Sub

    <Fact>
    Public Sub SaveSelectedSamplesWritesTheChosenSamplesToANewFile()
        Dim dataFile As String = CopyData("all.xad")
        Dim selected As String = Path.Combine(folder, "selected.xad")
        Start()
        Menu(13001, dataFile)

        ' The answer carries the target path and, after the semicolon, a second field. The written
        ' file keeps Sample 1 and leaves out Sample 2.
        Stubs.AnswerQueue.Enqueue(selected & ";2")
        Menu(72)

        Assert.Contains("Sample 1", File.ReadAllText(selected))
        Assert.DoesNotContain("Sample 2", File.ReadAllText(selected))
    End Sub

    ' ---- 6. files being acquired ----

    <Fact>
    Public Sub ARunsFileIsShownRunningAndAtItsEndSavedAndPrinted()
        Dim dataFile As String = CopyData("run.xad")
        shell.Registry.SetValue("AutoPrint", "1")
        Start()
        ' Events 1002 to 1004 come from acquisition: 1002 opens the running file, and 1004 with 1
        ' marks it as running in the node's Tag.
        Send(1002, dataFile)
        Assert.Equal({dataFile}, OpenFiles())
        Send(1003, dataFile)

        Send(1004, dataFile, 1)
        Assert.True(CBool(Root().Nodes(0).Tag))
        ' The running file's icon blinks: the timer swaps it for the running image each second.
        shell.Execute("wait 1500")
        Assert.Equal(9, Root().Nodes(0).ImageIndex)
        ' Close leaves a running file open, as the unchanged list shows.
        Menu(15)
        Assert.Equal({dataFile}, OpenFiles())

        Rename("Measured")
        ' 1004 with 3 ends the run: the Tag clears, the file is saved with the edit, and with
        ' AutoPrint set a report whose name starts with "run" is written to Reports.
        Send(1004, dataFile, 3)

        Assert.False(CBool(Root().Nodes(0).Tag))
        Assert.Equal("Measured", SavedSampleName(dataFile))
        Assert.NotEmpty(Directory.GetFiles(Path.Combine(folder, "Reports"), "run*"))
    End Sub
End Class
