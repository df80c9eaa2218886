Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Nodes
Imports Interop.AgtUIFramework

''' <summary>
''' The Assay context's jobs, driven through the shell stand-in as the program joins them (the shared
''' set-up in ContextFixture), on copies of the shipped assay.
''' </summary>
Public Class MethodContextTests
    Inherits FileContextTests

    ' Files a test left changed are rolled back in the close dialog at exit.
    Public Sub New()
        ' The closing answer handed to the base is the same "No" that
        ' CloseAsksToSaveAndNoDiscardsTheChanges queues for the save prompt, so unsaved edits are
        ' thrown away rather than written into the copied assays.
        MyBase.New("AgtMethodContext.CtrMethodContext", "agtmethod", ".xsy", "No")
    End Sub

    ''' <summary>
    ''' Every menu command is followed by Wait, so assertions after Menu see the state after the
    ''' node-click timer has fired; tests that call shell.Execute directly must call Wait
    ''' themselves.
    ''' </summary>
    Protected Overrides Sub Menu(ByVal id As Integer, ByVal ParamArray args() As Object)
        shell.MenuCommand(id, args)
        Wait()
    End Sub

    ''' <summary>Lets the context's 400 ms node-click timer run.</summary>
    Private Sub Wait()
        ' 600 ms leaves a 200 ms margin over the 400 ms timer, so one wait covers a click that was
        ' queued just before it.
        shell.Execute("wait 600")
    End Sub

    ''' <summary>
    ''' Walks the tree depth first, parent before children, reading column 1 (the key) of each node;
    ''' column 0 holds the caption. A file with two samples gives Root, Root/1, Root/1/1, Root/1/2.
    ''' </summary>
    Private Shared Function Keys(ByVal nodes As TreeListNodes) As List(Of String)
        Dim result As New List(Of String)
        For Each node As TreeListNode In nodes
            result.Add(CStr(node(1)))
            result.AddRange(Keys(node.Nodes))
        Next
        Return result
    End Function

    ''' <summary>
    ''' The lambda calls itself through visit, which works because the variable is assigned before
    ''' the first call. The search does not stop at a match, so the last match in preorder wins; an
    ''' absent key yields Nothing.
    ''' </summary>
    Private Function Node(ByVal key As String) As TreeListNode
        Dim found As TreeListNode = Nothing
        Dim visit As Action(Of TreeListNodes) = Sub(nodes)
                                                     For Each n As TreeListNode In nodes
                                                         If CStr(n(1)) = key Then found = n
                                                         visit(n.Nodes)
                                                     Next
                                                 End Sub
        visit(Tree().Nodes)
        Return found
    End Function

    ''' <summary>
    ''' An absent key sets the focus to Nothing. The context reacts on its timer, not at once, hence
    ''' the Wait.
    ''' </summary>
    Private Sub Click(ByVal key As String)
        Tree().FocusedNode = Node(key)
        Wait()
    End Sub

    ''' <summary>
    ''' True if any recorded invocation used the ProgId, whatever its order or count; use
    ''' Invocations.Last when the most recent component matters.
    ''' </summary>
    Private Function Invoked(ByVal progId As String) As Boolean
        Return shell.Invocations.Any(Function(i) i.ProgId = progId)
    End Function

    ' ---- 1. open ----

    <Fact>
    Public Sub OpenShowsTheChosenAssayAndItsSamplesInTheTree()
        Dim assayFile As String = CopyAssay("open.xsy")
        Start()
        Stubs.AnswerQueue.Enqueue(assayFile)
        ' The path queued before the command is the answer to the file prompt it raises.
        Menu(8)

        Assert.Equal({assayFile}, OpenFiles())
        Dim nodeKeys As List(Of String) = Keys(Tree().Nodes)
        Assert.Contains("Root/1", nodeKeys)
        ' Column 0 of the file node shows only the file name, not the folder.
        Assert.Equal("open.xsy", CStr(Node("Root/1")(0)))
        Dim sampleCount As Integer = 0
        For Each sample As Object In CurrentAssay().Chipset.Chips.First().Files.First().Samples
            sampleCount += 1
            ' Sample keys are one-based: the sample with Index 0 is Root/1/1, Index 1 is Root/1/2.
            Assert.Contains("Root/1/" & (CInt(sample.Index) + 1), nodeKeys)
        Next
        ' Guards against an assay without samples, which would let the loop pass without checking
        ' anything.
        Assert.True(sampleCount > 0)
    End Sub

    <Fact>
    Public Sub NamedFilesOpenAndTheRecentAssayListReopensThem()
        Dim first As String = CopyAssay("first.xsy")
        Dim second As String = CopyAssay("second.xsy")
        Start()
        shell.Execute("menu 13001 " & first)
        shell.Execute("menu 13001 " & second)
        ' One wait after both commands, since shell.Execute does not wait as Menu does.
        Wait()

        Assert.Equal({first, second}, OpenFiles())
        ' The recent list puts the newest file first, so the second file opened takes slot 1.
        Assert.Equal(second, shell.Setting("RecentAssay1"))
        Assert.Equal(first, shell.Setting("RecentAssay2"))
        Dim items As IAgtMenu = shell.Menu
        Assert.Equal(second, items.ToolTipText(37))
        ' Item 38 is visible because two recent entries exist.
        Assert.True(items.Visible(38))

        Menu(50)
        ' After everything is closed, item 38 reopens first, the entry in the second recent slot.
        Menu(38)
        Assert.Equal({first}, OpenFiles())
    End Sub

    <Fact>
    Public Sub AnOpenFileAForeignFileTypeAndAnExternallyChangedFileAreRefused()
        Dim assayFile As String = CopyAssay("twice.xsy")
        ' The copy has assay content but the .xad extension, so only the file type differs.
        Dim data As String = Path.ChangeExtension(CopyAssay("data.tmp"), "xad")
        File.Move(Path.Combine(folder, "data.tmp"), data)
        Start()
        Menu(13001, assayFile)

        ' Each refused open shows one message, and each queued "OK" answers one of them.
        Stubs.AnswerQueue.Enqueue("OK")
        Menu(13001, assayFile)
        Stubs.AnswerQueue.Enqueue("OK")
        Menu(13001, data)
        ' A file changed outside the program after its last save.
        Dim changed As String = CopyAssay("changed.xsy")
        Dim dc As New Interop.AgtAssayManagement.Assay()
        dc.Open(changed)
        dc.Save()
        dc.Close()
        ' The text is edited after Save, so the file no longer matches what the program last
        ' wrote.
        File.WriteAllText(changed, File.ReadAllText(changed).Replace("RNA Nano", "RNA Edited"))
        Stubs.AnswerQueue.Enqueue("OK")
        Menu(13001, changed)

        ' An empty queue proves all three refusals showed their message.
        Assert.False(Stubs.AnswerQueue.TryDequeue(Nothing))
        Assert.Equal({assayFile}, OpenFiles())
    End Sub

    ' ---- 2. nodes ----

    <Fact>
    Public Sub EachNodeShowsItsComponentAndTheTabsItNeeds()
        Dim assayFile As String = CopyAssay("nodes.xsy")
        Start()
        Menu(13001, assayFile)
        Assert.True(Invoked("agtuicompassayprop.agtassayproperties"))
        ' The update with key 2 carries all five tab captions as one pipe-joined string in element
        ' 0.
        Assert.Contains(shell.FrameworkUpdates, Function(u) u.Key = 2 AndAlso CStr(CType(u.Value, Array).GetValue(0)) = "General Properties|Assay Properties|Chip Summary|Result Flagging|Log Books")
        Assert.Contains(shell.FrameworkUpdates, Function(u) u.Key = 4 AndAlso CInt(CType(u.Value, Array).GetValue(0)) = 0)

        Click("Root")
        Dim help As Host.Shell.Invocation = shell.Invocations.Last(Function(i) i.ProgId = "gartevia.agtdisplayhtml")
        ' The help page path sits in element 0 of the array held in element 1 of the event
        ' parameters.
        Assert.EndsWith("Assay_Context_Help_Page.htm", CStr(CType(CType(help.EventParams, Array).GetValue(1), Array).GetValue(0)))

        Click("Root/1/1")
        ' A sample node fills two containers at once: the properties in the body and the chip
        ' image in a dialog.
        Assert.Equal("agtuicompassayprop.agtassayproperties", shell.Invocations.Last(Function(i) i.ContainerType = AgtUIContainerTypes.UIFW_CONTAINER_TYPE_BODY).ProgId)
        Assert.Equal("agtuicompchipimage.agtchipimage", shell.Invocations.Last(Function(i) i.ContainerType = AgtUIContainerTypes.UIFW_CONTAINER_TYPE_DIALOG).ProgId)

        ' The framework's tab strip: switching from tab 1 to the chip summary (2) and the log books (4).
        Send(1, 1, 2)
        Assert.Equal("agtuicompchipsummary.agtchipsummary", shell.Invocations.Last().ProgId)
        Send(1, 2, 4)
        Dim logbook As Host.Shell.Invocation = shell.Invocations.Last()
        Assert.Equal("agtuicomplogbook.agtlogbook", logbook.ProgId)
        ' The log book receives an info object in its parameters, not just a progId call.
        Assert.NotNull(TryCast(CType(CType(logbook.EventParams, Array).GetValue(1), Array).GetValue(0), Interop.ObvaLin.AgtUICompLogBookInfo))
        Send(1, 4, 3)
        Assert.Equal("agtuicomprfui.agtrfui", shell.Invocations.Last().ProgId)
        Menu(551)
        Assert.Equal("AgtUICompMethodProps.MethodPropsCtr", shell.Invocations.Last().ProgId)
    End Sub

    ' ---- 3. save ----

    <Fact>
    Public Sub SaveAsWritesTheNewFileAndRenamesItsNode()
        Dim assayFile As String = CopyAssay("old.xsy")
        Dim newFile As String = Path.Combine(folder, "new.xsy")
        Start()
        Menu(13001, assayFile)
        Rename("Renamed")
        Stubs.AnswerQueue.Enqueue(newFile)

        Menu(10)

        Assert.Equal({newFile}, OpenFiles())
        Assert.Equal("new.xsy", CStr(Node("Root/1")(0)))
        Assert.Equal("Renamed", SavedSampleName(newFile))
        ' Save As leaves the original file with its earlier content.
        Assert.NotEqual("Renamed", SavedSampleName(assayFile))
        Assert.Equal(newFile, shell.Setting("RecentAssay1"))
    End Sub

    <Fact>
    Public Sub ARefusedSignatureKeepsTheChangesUnsaved()
        Dim assayFile As String = CopyAssay("refused.xsy")
        ' With secure on, saving asks for a signature, which the queued "Cancel" refuses.
        Start(secure:=True)
        Menu(13001, assayFile)
        Rename("Unsigned")

        Stubs.AnswerQueue.Enqueue("Cancel")
        Menu(9)

        Assert.True(IsDirty())
        Assert.NotEqual("Unsigned", SavedSampleName(assayFile))
        ' Undoes the rename before the test ends.
        Menu(78)
    End Sub

    <Fact>
    Public Sub TreePopupSaveSavesTheFileThatWasRightClicked()
        Dim first As String = CopyAssay("first.xsy")
        Dim second As String = CopyAssay("second.xsy")
        Start()
        Menu(13001, first)
        Rename("Popup")
        Menu(13001, second)
        Const hidden As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        ' A right click focuses the first file's node without making it current; then Save is chosen in its popup.
        GetType(Control).GetMethod("OnMouseDown", hidden).Invoke(Tree(), New Object() {New MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0)})
        Tree().FocusedNode = Node("Root/1")
        ' The popup bar is reached through private members: the context's state, its bar, and the
        ' bar's ToolClick delegate, invoked with the save tool as if it had been clicked.
        Dim state As Object = context.GetType().GetProperty("mclsContextState", hidden).GetValue(context)
        Dim bar As AxInterop.Actbar2.AxActiveBar2 = CType(state.GetType().GetProperty("m_ifcContextMenuActiveBar", hidden).GetValue(state), AxInterop.Actbar2.AxActiveBar2)
        Dim click As [Delegate] = CType(GetType(AxInterop.Actbar2.AxActiveBar2).GetField("ToolClick", hidden).GetValue(bar), [Delegate])
        click.DynamicInvoke(bar, New AxInterop.Actbar2.IActiveBar2Events_ToolClickEvent(bar.Bands("AGT_CONTEXT_MENU").Tools("AGT_CONTEXT_MENU_ITEM_SAVE")))
        ' Only the first file, which was right-clicked but not current, holds the renamed sample.
        Assert.Equal("Popup", SavedSampleName(first))
    End Sub

    ' ---- 4. close ----

    <Fact>
    Public Sub CloseAsksToSaveAndNoDiscardsTheChanges()
        Dim assayFile As String = CopyAssay("close.xsy")
        Start()
        Menu(13001, assayFile)
        Dim saved As String = SavedSampleName(assayFile)
        Rename("Discarded")

        Stubs.AnswerQueue.Enqueue("No")
        Menu(15)

        Assert.Empty(OpenFiles())
        ' The file on disk still has the name read before the rename, so "No" discarded the
        ' change.
        Assert.Equal(saved, SavedSampleName(assayFile))
        Assert.DoesNotContain("Root/1", Keys(Tree().Nodes))
    End Sub

    ' ---- 5. import ----

    <Fact>
    Public Sub ImportWritesTheOlderFileAsAnAssayAndOpensIt()
        Dim old As String = Path.ChangeExtension(CopyAssay("older.tmp"), "asy")
        File.Move(Path.Combine(folder, "older.tmp"), old)
        Dim imported As String = Path.Combine(folder, "imported.xsy")
        Start()
        ' Two answers in order: the older file to read, then the name of the assay to write.
        Stubs.AnswerQueue.Enqueue(old)
        Stubs.AnswerQueue.Enqueue(imported)

        Menu(49)

        Assert.True(File.Exists(imported))
        Assert.Equal({imported}, OpenFiles())
        ' The import folder setting keeps the source file's folder.
        Assert.Equal(folder, shell.Setting("ImportFilePath"))
    End Sub

    ' ---- 6. print ----

    <Fact>
    Public Sub PrintWritesTheReportOfTheAssayAndItsSamples()
        Dim assayFile As String = CopyAssay("print.xsy")
        Dim report As String = Path.Combine(folder, "report.html")
        Start()
        Menu(13001, assayFile)

        Stubs.AnswerQueue.Enqueue(report)
        Menu(29)

        Dim text As String = File.ReadAllText(report)
        Assert.Contains("print.xsy", text)
        Assert.Contains("RNA Nano", text)
        Assert.Contains("AssayClass", text)
        ' The count must be a positive integer without a leading zero.
        Assert.Matches("<td>AssayTableDetails</td><td>[1-9][0-9]*</td>", text)
        Assert.Contains(CStr(FirstSample(CurrentAssay()).Name), text)
    End Sub

    ' ---- 7. export and the silent events ----

    <Fact>
    Public Sub ExportWritesTheSamplesIntoTheChosenFolder()
        Dim assayFile As String = CopyAssay("export.xsy")
        Dim target As String = Path.Combine(folder, "chosen")
        Start()
        Menu(13001, assayFile)

        Stubs.AnswerQueue.Enqueue(target)
        Menu(11)

        ' The export file name is the assay's base name followed by _Samples.csv.
        Assert.True(File.Exists(Path.Combine(target, "export_Samples.csv")))
        ' Editing after the export still marks the file dirty, so the export did not stop change
        ' tracking.
        Rename("Still tracked")
        Assert.True(IsDirty())
    End Sub

    <Fact>
    Public Sub ExportToDatabaseExportsTheCurrentFileWithoutADialog()
        Dim assayFile As String = CopyAssay("db.xsy")
        Start()
        Menu(13001, assayFile)
        ' No answer is queued, and the file still lands in the Export folder, so this command asks
        ' nothing.
        Menu(54)
        Assert.True(File.Exists(Path.Combine(folder, "Export", "db_Samples.csv")))
    End Sub

    <Fact>
    Public Sub SilentImportPrintAndExportWorkOnNamedFiles()
        Dim old As String = CopyAssay("silent.asy")
        Dim imported As String = Path.Combine(folder, "silent.xsy")
        Start()
        ' The source and destination go in the event parameters instead of through prompts.
        Send(2017, old, imported)
        Assert.True(File.Exists(imported))

        Menu(13001, imported)
        Send(2018, imported)
        ' Silent print and export write into fixed Reports and Export folders named after the
        ' assay.
        Assert.True(File.Exists(Path.Combine(folder, "Reports", "silent.html")))
        Send(2019, imported)
        Assert.True(File.Exists(Path.Combine(folder, "Export", "silent_Samples.csv")))
    End Sub

    ' ---- 8. framework events ----

    <Fact>
    Public Sub FrameworkEventsReportAndSelectTheOpenFiles()
        Dim first As String = CopyAssay("ev1.xsy")
        Dim second As String = CopyAssay("ev2.xsy")
        Start()
        Menu(13001, first)
        Menu(13001, second)

        ' Element 1 of the returned array holds the number of open files.
        Dim list As Array = Send(2008, New Object() {Nothing, Nothing})
        Assert.Equal(2, CInt(list.GetValue(1)))
        ' The file opened last is the current one.
        Assert.Equal(second, CStr(Query(2011)))

        ' Selecting an open assayFile makes it current; an unopened one is opened.
        Send(1015, first)
        Wait()
        Assert.Equal(first, CStr(Query(2011)))

        Rename("Other user")
        Assert.True(IsDirty())
        ' This event clears the dirty flag.
        Send(4006)
        Assert.False(IsDirty())

        ' 4009 disables the tree and 4010 enables it again.
        Send(4009)
        Assert.False(Tree().Enabled)
        Send(4010)
        Assert.True(Tree().Enabled)
    End Sub

    ' ---- 9. the shell's menus and context bar, tab captions ----

    <Fact>
    Public Sub TheMenuBarShowsTheFileMenuWithItsCommandsAndTheRecentAssays()
        Dim assayFile As String = CopyAssay("menu.xsy")
        Start()
        Menu(13001, assayFile)

        ' The File menu is found by its Tag, 18, among the top-level items of the shell's menu
        ' strip.
        Dim fileMenu As ToolStripMenuItem = shell.Form.MainMenuStrip.Items.OfType(Of ToolStripMenuItem)().Single(Function(m) CInt(m.Tag) = 18)
        Assert.True(fileMenu.Visible)
        Dim shown As List(Of Integer) = fileMenu.DropDownItems.Cast(Of ToolStripItem)().Where(Function(i) i.Available).Select(Function(i) CInt(i.Tag)).ToList()
        ' Close, Close all, Save As, Undo, Import, Page setup and the recent assay.
        Assert.Empty({15, 50, 10, 78, 49, 12, 37}.Except(shown))
    End Sub

    <Fact>
    Public Sub ASampleNodeShowsItsChipAndWellInTheContextBar()
        Dim assayFile As String = CopyAssay("well.xsy")
        Start()
        Menu(13001, assayFile)
        Click("Root/1/2")

        ' The context bar is the single Label in the second panel of the form's single split
        ' container.
        Dim bar As Label = shell.Form.Controls.OfType(Of SplitContainer)().Single().Panel2.Controls.OfType(Of Label)().Single()
        ' Root/1/2 is the second sample, so its well is 2.
        Assert.EndsWith("well 2", bar.Text)
    End Sub

    <Fact>
    Public Sub AfterAReturnToTheContextANodeSendsTheTabCaptionsAgain()
        Dim assayFile As String = CopyAssay("return.xsy")
        Start()
        Menu(13001, assayFile)
        Dim data As Host.Shell.LoadedContext = shell.AddContext("ZennoFen.CtrlDataContext", CType(CreateObject("ZennoFen.CtrlDataContext"), IAgtUIContext))
        Assert.True(shell.SwitchTo(data))
        ' Clearing here limits the check below to updates sent after the return.
        shell.FrameworkUpdates.Clear()

        Assert.True(shell.SwitchTo(shell.FindContext(ProgId)))
        Click("Root/1/1")
        Assert.Contains(shell.FrameworkUpdates, Function(u) u.Key = 2 AndAlso CStr(CType(u.Value, Array).GetValue(0)) = "General Properties|Assay Properties|Chip Summary|Result Flagging|Log Books")
    End Sub
End Class
