Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Nodes
Imports Interop.AgtDiagDCCont
Imports Interop.AgtUIFramework

''' <summary>
''' The Verification context's jobs through the shell stand-in as the program joins it (the shared
''' set-up in ContextFixture).
''' </summary>
Public Class ValidationContextTests
    Inherits ContextFixture

    Private instrumentContext As Instruments

    ' At exit a verification that ran turns read-only (Yes); its instrument's result is not overridden (No).
    Public Sub New()
        MyBase.New("GalroLio.ctrlValidation", "galrolio", "Yes", "No")
        shell.Form.Show()
    End Sub

    ''' <summary>
    ''' The Instrument context's part that this context asks for (event 1007): the acquisition server,
    ''' the dialog manager, the verification features and the handles of the online instruments.
    ''' </summary>
    Private Class Instruments
        Implements IAgtUIContext
        Public ReadOnly Daq As New Interop.DataAcqServer.InstrumentControlClass
        Public ReadOnly Conns As New List(Of Integer)
        Public ReadOnly Features As New Interop.AgtFSProviderUtils.CValidDiagFeatures

        ''' <summary>Connects the simulated instrument (port 0).</summary>
        Public Function Connect() As Integer
            Dim state As Interop.DataAcqServer.DAQ_Initialization_State
            Dim saved As String = Nothing
            Dim reader As Interop.BioReader.DAQBioReader = Nothing
            Dim hConn As Integer
            hConn = Daq.TryGoingOnline("", "", False, 0, Process.GetCurrentProcess().Id, False, Nothing, state, saved, reader)
            Conns.Add(hConn)
            Return hConn
        End Function

        Public Sub Update(ByVal lngEventType As Integer, ByRef args As Array) Implements IAgtUIContext.Update
            If lngEventType <> 1007 Then Exit Sub
            Dim list As New List(Of Object) From {Daq, New Interop.AgtDialogMgr.CDialogManager, Features}
            list.AddRange(Conns.Cast(Of Object))
            args(0) = list.ToArray()
        End Sub

        Public Sub Init(ByVal lngCookie As Integer, ByVal pAppContext As IAgtAppContext, ByVal pUIContainer As IAgtUIContainer, ByVal pUIFramework As IAgtUIFramework) Implements IAgtUIContext.Init
        End Sub
        Public Sub Enter() Implements IAgtUIContext.Enter
        End Sub
        Public Sub Leave(ByRef blnCancel As Boolean) Implements IAgtUIContext.Leave
        End Sub
        Public Sub Terminate() Implements IAgtUIContext.Terminate
        End Sub
        Public ReadOnly Property Image As Object Implements IAgtUIContext.Image
        Public ReadOnly Property MenuItems As Object Implements IAgtUIContext.MenuItems
        Public ReadOnly Property Name As String Implements IAgtUIContext.Name
            Get
                Return "Instrument"
            End Get
        End Property
        Public ReadOnly Property ToolBarItems As Object Implements IAgtUIContext.ToolBarItems
    End Class

    ''' <summary>Creates the context by its ProgId, as the shell's LoadContexts does, and enters it.</summary>
    Private Shadows Sub Start(Optional ByVal withInstrument As Boolean = False)
        instrumentContext = New Instruments
        If withInstrument Then instrumentContext.Connect()
        shell.AddContext("BelroDor.ctrlInstContext", instrumentContext)
        context = CType(CreateObject(ProgId), IAgtUIContext)
        Assert.True(shell.SwitchTo(shell.AddContext(ProgId, context)))
        Pump()
    End Sub

    ''' <summary>Notifications of the simulated instrument arrive on this thread.</summary>
    Private Shared Sub Pump()
        For i As Integer = 1 To 20
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Next
    End Sub

    Private Sub Menu(ByVal id As Integer, ByVal ParamArray args() As Object)
        shell.MenuCommand(id, args)
        Pump()
    End Sub

    Private Function AllNodes() As List(Of TreeListNode)
        Dim result As New List(Of TreeListNode)
        Dim walk As Action(Of TreeListNodes) = Sub(nodes)
                                                   For Each n As TreeListNode In nodes
                                                       result.Add(n)
                                                       walk(n.Nodes)
                                                   Next
                                               End Sub
        walk(Tree.Nodes)
        Return result
    End Function

    ''' <summary>The test IDs shown in the tree (test nodes carry their ID as Tag).</summary>
    Private Function ShownTests() As List(Of Integer)
        Return AllNodes().Where(Function(n) n.Nodes.Count = 0 AndAlso TypeOf n.Tag Is Integer AndAlso CInt(n.Tag) > 0).Select(Function(n) CInt(n.Tag)).Distinct().OrderBy(Function(i) i).ToList()
    End Function

    ''' <summary>The current file's verification container (event 5007 hands it out).</summary>
    Private Function CurrentDC() As AgtVespucciDiagDC
        Return CType(shell.SendToCurrent(EnumAgtUIEventType.AGT_UI_ASSISTANT_BEFORE_REVERSE, New Object() {Nothing}).GetValue(0), AgtVespucciDiagDC)
    End Function

    ''' <summary>A new verification; with an instrument (1) its instrument/cartridge combination is chosen (event 5008).</summary>
    Private Sub NewVerification(ByVal instrument As Short)
        Menu(61)
        If instrument = 0 Then Exit Sub
        shell.SendToCurrent(EnumAgtUIEventType.AGT_UI_REL_DATA_CATEGORY_CHECKED, New Object() {New Object() {"Instrument/Cartridge"}, CShort(0), instrument})
        Pump()
    End Sub

    <Fact>
    Public Sub ShellLoadsTheContextByProgId()
        Start()
        Assert.Equal("Verification", shell.Current.Context.Name)
        Assert.Contains(shell.Invocations, Function(i) i.ProgId.ToLower() = "gartevia.agtdisplayhtml")
    End Sub

    <Fact>
    Public Sub NewShowsOnlyTestsThatPassTheLicenceFilter()
        Start(withInstrument:=True)
        NewVerification(1)
        ' Instrument test 30 (execution engine 4) needs the molecular licence, which the stand-in refuses.
        Assert.Equal(New List(Of Integer) From {1, 10, 11, 20}, ShownTests())
        ' Choosing no instrument (-1) again shows no error box, which would take this answer.
        Stubs.AnswerQueue.Enqueue("OK")
        shell.SendToCurrent(EnumAgtUIEventType.AGT_UI_REL_DATA_CATEGORY_CHECKED, New Object() {New Object() {"Instrument/Cartridge"}, CShort(0), CShort(-1)})
        Pump()
        Assert.True(Stubs.AnswerQueue.TryDequeue(Nothing))
    End Sub

    <Fact>
    Public Sub SoftwareRunSavesResultsAndReopensReadOnlyOnClose()
        Start()
        NewVerification(0)
        Dim target As String = Path.Combine(folder, "run.xml")
        Stubs.AnswerQueue.Enqueue(target)   ' the save dialog before the first run
        Stubs.AnswerQueue.Enqueue("OK")     ' "Verification Run Complete."
        Menu(401)
        Dim saved As New AgtVespucciDiagDC
        saved.Open(target, True)
        Assert.Equal(1, saved.TestSet.Tests.Item("1").Results.Count)
        Assert.True(saved.TestSet.Tests.Item("1").Results.Last.Passed)
        ' Hardware tests need an instrument: none ran.
        Assert.Equal(0, saved.TestSet.Tests.Item("10").Results.Count)

        Stubs.AnswerQueue.Enqueue("Yes")    ' "... saved as a read only file. Continue?"
        Menu(15)
        Assert.True(CurrentDC().IsReadOnly)
        Assert.Contains(AllNodes(), Function(n) CStr(n.GetValue(0)) = Environment.MachineName)
        Assert.Contains(target, shell.AppUpdates.Where(Function(u) u.Key = 1008).Select(Function(u) CStr(CType(u.Value, Array).GetValue(1))))
    End Sub

    <Fact>
    Public Sub RunOnTheSimulatedInstrumentRecordsPassAndFail()
        Start(withInstrument:=True)
        NewVerification(1)
        Stubs.AnswerQueue.Enqueue(Path.Combine(folder, "instrument.xml"))
        Stubs.AnswerQueue.Enqueue("Continue")   ' dlgTestFailed for the heater plate
        Stubs.AnswerQueue.Enqueue("OK")
        Menu(401)
        Dim tests As ITests = CurrentDC().TestSet.Tests
        Assert.True(tests.Item("10").Results.Last.Passed)           ' a chip is present
        Assert.False(tests.Item("11").Results.Last.Passed)          ' the heater is off
        Assert.Equal("False", tests.Item("11").Results.Last.NamedValues.ItemAt(0).Value)
        Assert.Contains(shell.AppUpdates, Function(u) u.Key = 2020)
        Assert.Contains(shell.AppUpdates, Function(u) u.Key = 2021)
        ' Closing turns it read-only and registers the verified instrument in the system data.
        Stubs.AnswerQueue.Enqueue("Yes")
        Stubs.AnswerQueue.Enqueue("No")        ' the computed result is not overridden
        Menu(15)
        Assert.Contains("<SerialNumber>DEMO</SerialNumber>", CType(shell.SDAL, Interop.SystemDataAccess.SDALayer).GetInstruments())
    End Sub

    <Fact>
    Public Sub AbortAtAFailedTestStopsTheRun()
        Start(withInstrument:=True)
        NewVerification(1)
        Stubs.AnswerQueue.Enqueue(Path.Combine(folder, "abort.xml"))
        Stubs.AnswerQueue.Enqueue("Abort")      ' dlgTestFailed for the heater plate
        Stubs.AnswerQueue.Enqueue("OK")
        Menu(401)
        Dim tests As ITests = CurrentDC().TestSet.Tests
        Assert.Equal(1, tests.Item("11").Results.Count)
        Assert.Equal(0, tests.Item("30").Results.Count)    ' after the heater plate: not run
    End Sub

    <Fact>
    Public Sub SecureModeRunNeedsTheSignature()
        shell.Registry.SetValue("SecureMode", "1")
        Start()
        NewVerification(0)
        Stubs.AnswerQueue.Enqueue("Cancel")     ' no signature: no run
        Menu(401)
        Assert.Equal(0, CurrentDC().TestSet.Tests.Item("1").Results.Count)
        Stubs.AnswerQueue.Enqueue(Environment.UserName & ";secret;verification")
        Stubs.AnswerQueue.Enqueue(Path.Combine(folder, "secure.xml"))
        Stubs.AnswerQueue.Enqueue("OK")
        Menu(401)
        Assert.Equal(1, CurrentDC().TestSet.Tests.Item("1").Results.Count)
    End Sub

    <Fact>
    Public Sub FilteredTestsRunBehindTheLicenceCheck()
        Start(withInstrument:=True)
        NewVerification(1)
        ' The licence check hides test 30; the test selects it past the check.
        For Each t As ITest In CurrentDC().TestSet.Tests
            t.Apply = (t.ID = 30)
        Next
        Stubs.AnswerQueue.Enqueue(Path.Combine(folder, "licensed.xml"))
        Stubs.AnswerQueue.Enqueue("OK")
        Menu(401)
        Dim tests As ITests = CurrentDC().TestSet.Tests
        Assert.True(tests.Item("30").Results.Last.Passed)
        Assert.Equal(0, tests.Item("1").Results.Count)
    End Sub

    <Fact>
    Public Sub OpenWithPreviewRecentFileAndCloseAll()
        Start()
        NewVerification(0)
        Dim target As String = Path.Combine(folder, "open.xml")
        Stubs.AnswerQueue.Enqueue(target)
        Stubs.AnswerQueue.Enqueue("OK")
        Menu(401)
        Stubs.AnswerQueue.Enqueue("Yes")
        Menu(50)                            ' the run file stays, read-only
        Assert.True(CurrentDC().IsReadOnly)
        Menu(50)
        Assert.Empty(ShownTests())

        ' The file dialog's preview reads the preview that the save stored in the file.
        Dim preview As String = CType(New Interop.AgtDiagDCMgr.AgtDataAccessDiagDC, Interop.AgtDataAccess.IAgtDataAccess).Preview(target)
        Assert.Contains("Installation qualification", preview)
        Stubs.AnswerQueue.Enqueue(target)
        Menu(8)
        Assert.Equal(New List(Of Integer) From {1, 20}, ShownTests())
        Dim recent As Object = Nothing
        shell.Registry.GetValue("RecentVldFile1", recent)
        Assert.Equal(target, recent)
        Menu(15)
        Menu(37)
        Assert.Equal(New List(Of Integer) From {1, 20}, ShownTests())
    End Sub

    <Fact>
    Public Sub PrintAndPageSetup()
        Start()
        NewVerification(0)
        Stubs.AnswerQueue.Enqueue(Path.Combine(folder, "print.xml"))
        Stubs.AnswerQueue.Enqueue("OK")
        Menu(401)
        Dim report As String = Path.Combine(folder, "report.html")
        Stubs.AnswerQueue.Enqueue(report)
        Menu(29)
        Assert.Contains("Software installation", File.ReadAllText(report))
        Stubs.AnswerQueue.Enqueue("Landscape")
        Menu(12)
        Dim orientation As Object = Nothing
        shell.Registry.GetValue("ReportOrientation", orientation)
        Assert.Equal("Landscape", orientation)
    End Sub

    <Fact>
    Public Sub TreePopupCloseClosesTheFile()
        Start()
        Stubs.AnswerQueue.Enqueue(shell.Setting("ValidationTestXML"))
        Menu(8)
        Dim bar As AxInterop.Actbar2.AxActiveBar2 = CType(context, Control).Controls.OfType(Of AxInterop.Actbar2.AxActiveBar2)().Single()
        Dim tool As Interop.Actbar2.Tool = bar.Bands("GALROLIO_MENU").Tools("AGT_CONTEXT_MENU_ITEM_CLOSE")
        ' The popup menu's item raises the control's ToolClick, as a click on it does.
        Dim click As [Delegate] = CType(GetType(AxInterop.Actbar2.AxActiveBar2).GetField("ToolClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(bar), [Delegate])
        click.DynamicInvoke(bar, New AxInterop.Actbar2.IActiveBar2Events_ToolClickEvent(tool))
        Assert.Empty(ShownTests())
    End Sub

    <Fact>
    Public Sub ANewVerificationIsListedAboveTheOpenFiles()
        Start()
        Stubs.AnswerQueue.Enqueue(shell.Setting("ValidationTestXML"))
        Menu(8)
        NewVerification(0)
        Assert.Equal(Path.GetFileName(shell.Setting("ValidationTestXML")), CStr(Tree.Nodes(0).Nodes(1).GetValue(0)))
    End Sub

    <Fact>
    Public Sub PassedTestShowsPassedAndTheReportShowsTheFailure()
        ' Test 20 looks for a file that is not installed: one software test passes, one fails.
        Dim testSet As String = Path.Combine(folder, "tests.xml")
        File.WriteAllText(testSet, File.ReadAllText(shell.Setting("ValidationTestXML")).Replace(">Analysis.dll<", ">Missing.dll<"))
        shell.Registry.SetValue("ValidationTestXML", testSet)
        Start()
        NewVerification(0)
        Stubs.AnswerQueue.Enqueue(Path.Combine(folder, "mixed.xml"))
        Stubs.AnswerQueue.Enqueue("Continue")   ' dlgTestFailed for test 20
        Stubs.AnswerQueue.Enqueue("OK")
        Menu(401)
        Assert.Equal(3, AllNodes().First(Function(n) n.Nodes.Count = 0 AndAlso TypeOf n.Tag Is Integer AndAlso CInt(n.Tag) = 1).ImageIndex)   ' imgTestPassed
        Dim report As String = Path.Combine(folder, "report.html")
        Stubs.AnswerQueue.Enqueue(report)
        Menu(29)
        Assert.Contains("Overall_Validation_Result</td><td>Executed, failed", File.ReadAllText(report))
    End Sub

    <Fact>
    Public Sub TreePopupOpensOnAChildNodeNotOnTheRoot()
        Start()
        NewVerification(0)
        Dim bar As AxInterop.Actbar2.AxActiveBar2 = CType(context, Control).Controls.OfType(Of AxInterop.Actbar2.AxActiveBar2)().Single()
        Dim opened As New List(Of String)
        AddHandler bar.BandOpen, Sub(s, e) opened.Add(e.band.Name)
        Dim mouseUp As Reflection.MethodInfo = GetType(Control).GetMethod("OnMouseUp", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Tree.FocusedNode = Tree.Nodes(0)
        mouseUp.Invoke(Tree, New Object() {New MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0)})
        Assert.Empty(opened)
        Tree.FocusedNode = Tree.Nodes(0).FirstNode
        mouseUp.Invoke(Tree, New Object() {New MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0)})
        Assert.Equal(New List(Of String) From {"GALROLIO_MENU"}, opened)
    End Sub

    <Fact>
    Public Sub SilentSaveLeavesANewVerificationUnsaved()
        Start()
        NewVerification(0)
        Dim name As String = CStr(Tree.Nodes(0).FirstNode.GetValue(0))
        File.Delete(name)
        shell.SendToCurrent(EnumAgtUIEventType.AGT_UI_FILE_IS_DIRTY, New Object() {True})
        Assert.False(File.Exists(name))
    End Sub

    ' ---- the shell's menus after another context ----

    <Fact>
    Public Sub AfterTheDataContextTheFileMenuShowsOnlyThisContextsCommands()
        Assert.True(shell.SwitchTo(shell.AddContext("ZennoFen.CtrlDataContext", CType(CreateObject("ZennoFen.CtrlDataContext"), IAgtUIContext))))
        Start()

        Dim shown As List(Of Integer) = (From menu In shell.Form.MainMenuStrip.Items.OfType(Of ToolStripMenuItem)()
                                         From item In menu.DropDownItems.Cast(Of ToolStripItem)()
                                         Where item.Available Select CInt(item.Tag)).ToList()
        Assert.Contains(8, shown)
        ' Save, Save As, Export and Undo are the Data context's; this context never shows them.
        Assert.Empty({9, 10, 11, 78}.Intersect(shown))
    End Sub

End Class
