Imports System.Reflection
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Nodes
Imports Interop.AgtUIFramework

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The Instrument context's jobs, driven through the shell stand-in as the program joins them: the
''' shell creates the context by its ProgId, enters it and sends it menu commands and events; dialogs
''' take their answers from the answer queue. The licence stand-in refuses, so run tests begin behind
''' the licence check: they call the steps of ProcessStartRun that follow CanStartRun. Runs go to the
''' simulated instrument (port 0), whose notifications arrive on this thread while it pumps messages.
''' </summary>
Public Class InstrumentContextTests
    Implements IDisposable

    Private Const ProgId As String = "BelroDor.ctrlInstContext"
    Private Const SingleInstrument As String = "agtuicompsingleinstrument.agtsingleinst"
    Private Const MultiInstrument As String = "agtuicompmultiinstrument.agtmultiinst"
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "belrodor-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly assayFile As String
    Private shell As Host.Shell
    Private context As IAgtUIContext

    Public Sub New()
        Directory.CreateDirectory(folder)
        Environment.SetEnvironmentVariable("AGT_SETTINGS", Path.Combine(folder, "Settings.ini"))
        Stubs.AnswerQueue.Clear()
        shell = New Host.Shell()
        ' The assay and its simulation data file are copied, so runs and saves never touch the install folder.
        Dim assays As String = Path.Combine(shell.Setting("InstallDirectory"), "Assays")
        For Each file As String In Directory.GetFiles(assays)
            IO.File.Copy(file, Path.Combine(folder, Path.GetFileName(file)))
        Next
        assayFile = Directory.GetFiles(folder, "*.xsy").Single()
        ' The simulated instrument replays the assay's simulation data file: name it with its full path.
        Dim simulation As String = Directory.GetFiles(folder, "*.xad").Single()
        IO.File.WriteAllText(assayFile, IO.File.ReadAllText(assayFile).Replace("SimulationFile=""" & Path.GetFileName(simulation) & """", "SimulationFile=""" & simulation & """"))
        ' The install folder's settings that the context reads, here pointing into the test's folder.
        For Each setting As String In {"InstallDirectory=" & folder, "DefaultDemoAssayToRun=" & assayFile, "DefaultDir=1",
                                       "DailyDirectory=0", "AutoRun=0", "LimitPacketFilesSize=1", "PacketFilesSize=100",
                                       "FileNamePrefix=0", "FileNameAssayClassName=1", "FileNameSerialNo=1", "FileNameDate=0", "FileNameTime=0"}
            shell.Registry.SetValue(setting.Split("="c)(0), setting.Substring(setting.IndexOf("="c) + 1))
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Stubs.AnswerQueue.Clear()
        If context IsNot Nothing Then
            Dim cancel As Boolean
            context.Leave(cancel)
            context.Terminate()
        End If
        If Not shell.Form.IsDisposed Then shell.Form.Dispose()
        Stubs.AnswerQueue.Clear()
        Environment.SetEnvironmentVariable("AGT_SETTINGS", Nothing)
        Try
            Directory.Delete(folder, True)
        Catch ex As IOException
        End Try
    End Sub

    ''' <summary>Creates the context by its ProgId, as the shell's LoadContexts does, and enters it.</summary>
    Private Sub Start()
        shell.Form.Show()
        context = CType(CreateObject(ProgId), IAgtUIContext)
        shell.SwitchTo(shell.AddContext(ProgId, context))
        Application.DoEvents()
    End Sub

    Private Function Send(ByVal eventId As Integer, ByVal ParamArray args() As Object) As Array
        Return shell.SendToCurrent(eventId, args)
    End Function

    Private Function Tree() As TreeList
        Return CType(context, Control).Controls.OfType(Of TreeList)().Single()
    End Function

    Private Function Field(ByVal name As String) As Object
        Return context.GetType().GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(context)
    End Function

    Private Function [Call](ByVal target As Object, ByVal name As String, ByVal ParamArray args() As Object) As Object
        Return target.GetType().InvokeMember(name, BindingFlags.InvokeMethod Or BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic, Nothing, target, args)
    End Function

    Private Function Pane() As BelroDor.CInstPaneInfoClass
        Return CType(Field("m_clsCurrentInstPaneInfo"), BelroDor.CInstPaneInfoClass)
    End Function

    ''' <summary>Pumps messages until the condition holds (at most a minute).</summary>
    Private Shared Sub WaitFor(ByVal condition As Func(Of Boolean))
        Dim until As DateTime = DateTime.Now.AddMinutes(1)
        While Not condition() AndAlso DateTime.Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Assert.True(condition(), "timed out")
    End Sub

    Private Function AppUpdates(ByVal id As Integer) As List(Of Object())
        Return shell.AppUpdates.Where(Function(u) u.Key = id).Select(Function(u) CType(u.Value, Array).Cast(Of Object)().ToArray()).ToList()
    End Function

    ''' <summary>Connects the current pane to the simulated instrument, as the single-instrument view's connect does.</summary>
    Private Sub Connect()
        Dim args As Array = Send(2005, False, Nothing)
        Assert.True(CBool(args.GetValue(1)))
        Assert.True(Pane().ConnectionHandle < 0)
    End Sub

    ''' <summary>The steps of ProcessStartRun after the CanStartRun check (whose licence check refuses here).</summary>
    Private Function StartRunBehindLicenceCheck() As String
        Dim paneInfo As BelroDor.CInstPaneInfoClass = Pane()
        paneInfo.DataFile = CStr([Call](Field("m_clsInstUtils"), "GetDefaultDataFileName", paneInfo))
        Assert.True(CBool([Call](context, "PrepareDCForRun", paneInfo)))
        Assert.True(CBool([Call](context, "StartRun", paneInfo)))
        Return paneInfo.DataFile
    End Function

    <Fact>
    Public Sub Tree_ShowsAllInstrumentsWithOnePanePerPort_AndNodesInvokeTheirComponents()
        Start()
        Dim root As TreeListNode = Tree().Nodes(0)
        Assert.Equal("All Instruments", CStr(root(0)))
        Assert.True(root.Nodes.Count >= 1)
        ' Entering connected every pane: the first one (the simulation port) holds the default assay.
        Assert.Equal(0, Pane().Port)
        Assert.Equal(assayFile, Pane().AssayFile)
        Assert.Equal(SingleInstrument, shell.Invocations.Last().ProgId)
        Assert.Equal("Demo", CStr(root.Nodes(0)(0)))
        ' The menu bar comes from the context's menu band and its three sub-bands.
        Assert.Equal(4, CType(context.MenuItems, Array).Length)

        Tree().SetFocusedNode(root)
        Assert.Equal(MultiInstrument, shell.Invocations.Last().ProgId)
        Tree().SetFocusedNode(root.Nodes(0))
        Assert.Equal(SingleInstrument, shell.Invocations.Last().ProgId)
    End Sub

    <Fact>
    Public Sub OpenAssay_FromTheMenuAndTheRecentList_LoadsItIntoTheCurrentInstrument()
        Start()
        Dim other As String = Path.Combine(folder, "Other.xsy")
        IO.File.Copy(assayFile, other)
        Stubs.AnswerQueue.Enqueue(other)
        shell.MenuCommand(8)
        Assert.Equal(other, Pane().AssayFile)
        Assert.Equal(other, shell.Setting("RecentAssay1"))
        Assert.Equal(other, shell.Menu.ToolTipText(37))

        shell.MenuCommand(13001, assayFile)
        Assert.Equal(assayFile, Pane().AssayFile)
        Assert.Equal(other, shell.Setting("RecentAssay2"))
    End Sub

    <Fact>
    Public Sub StartRun_FromTheShell_IsRefusedForTheMissingLicence()
        Start()
        Connect()
        Stubs.AnswerQueue.Enqueue("OK")
        Dim args As Array = Send(2003, Nothing, 0)
        Assert.False(CBool(args.GetValue(0)))
        ' The refusal was shown (the queued answer is taken) and the node shows the error image.
        Dim answer As String = Nothing
        Assert.False(Stubs.AnswerQueue.TryDequeue(answer))
        Assert.Equal(7, Pane().TreeNode.ImageIndex)
        Assert.Empty(AppUpdates(1002))
        Assert.False(Pane().IsOnGoingInstRun)
    End Sub

    <Fact>
    Public Sub CanStartRun_ChecksConnectionReadinessAndLicence()
        Start()
        Dim utilities As Object = Field("m_clsInstUtils")
        ' 2 = INST_CONFIG_ERROR_SELECTION: a non-demo assay without an instrument.
        Assert.Equal(2, CInt([Call](utilities, "CanStartRun", Pane())))
        Connect()
        Dim status As Object = CType(Field("m_DAQ"), Interop.DataAcqServer.IDAQInstrumentControl).GetReader(Pane().ConnectionHandle).GetStatus()
        status.LidOpen = True
        ' 1 = INST_CONFIG_ERROR_NOT_READY: the lid is open.
        Assert.Equal(1, CInt([Call](utilities, "CanStartRun", Pane())))
        status.LidOpen = False
        ' 4 = INST_CONFIG_ERROR_LICENSE: ready, chip in, no licence.
        Assert.Equal(4, CInt([Call](utilities, "CanStartRun", Pane())))
    End Sub

    <Fact>
    Public Sub Run_OnTheSimulatedInstrument_WritesACompleteDataFile()
        ' Older packet files of 3 GB in all, above the 100 MB limit: the run's end deletes them, oldest first.
        Dim packets As String = Path.Combine(folder, "Data", "Packets")
        Directory.CreateDirectory(packets)
        For Each name As String In {"old1.pck", "old2.pck"}
            Using stream As FileStream = IO.File.Create(Path.Combine(packets, name))
                stream.SetLength(1536L * 1024 * 1024)
            End Using
        Next
        Start()
        Connect()
        Dim dataFile As String = StartRunBehindLicenceCheck()
        Assert.StartsWith(Path.Combine(folder, "Data"), dataFile)
        ' The data file went to the Data context as the run started, then as running.
        Assert.Equal(dataFile, AppUpdates(1002).Single()(0))
        Assert.Contains(AppUpdates(1004), Function(u) CStr(u(0)) = dataFile AndAlso CInt(u(1)) = 1)
        Assert.True(CBool(Send(2013, New Object() {Nothing}).GetValue(0)))

        WaitFor(Function() AppUpdates(1004).Any(Function(u) CInt(u(1)) = 3))
        Assert.False(CBool(Send(2013, New Object() {Nothing}).GetValue(0)))
        Dim run As New Interop.AgtAssayManagement.Assay()
        run.Open(dataFile)
        Dim samples = run.Chipset.Chips.First().Files.First().Samples
        Assert.True(samples.Count > 0)
        Assert.All(Enumerable.Range(0, samples.Count), Sub(i) Assert.True(samples.ItemAt(i).DataStatus.FinishedDataAcq))
        Assert.Equal({Path.GetFileNameWithoutExtension(dataFile) & ".pck"}, Directory.GetFiles(packets).Select(Function(f) Path.GetFileName(f)))
        ' After the run the pane is free again with its assay reopened.
        Assert.Equal("", Pane().DataFile)
        Assert.Equal(assayFile, Pane().AssayFile)
    End Sub

    <Fact>
    Public Sub StopRun_AfterTheConfirmation_AbortsTheRun()
        Start()
        Connect()
        Dim dataFile As String = StartRunBehindLicenceCheck()
        Stubs.AnswerQueue.Enqueue("Yes")
        Assert.True(CBool(Send(2025, New Object() {Nothing}).GetValue(0)))
        WaitFor(Function() AppUpdates(1004).Any(Function(u) CStr(u(0)) = dataFile AndAlso CInt(u(1)) = 2))
        Assert.DoesNotContain(AppUpdates(1004), Function(u) CInt(u(1)) = 3)
        Assert.False(Pane().IsOnGoingInstRun)
    End Sub

    <Fact>
    Public Sub StopRun_Declined_LeavesTheRunGoing()
        Start()
        Connect()
        StartRunBehindLicenceCheck()
        Stubs.AnswerQueue.Enqueue("No")
        Assert.False(CBool(Send(2025, New Object() {Nothing}).GetValue(0)))
        Assert.False(Pane().IsManualStopRun)
        WaitFor(Function() AppUpdates(1004).Any(Function(u) CInt(u(1)) = 3))
    End Sub

    <Fact>
    Public Sub Recovery_AfterAUICrash_ReopensTheInterruptedRunsDataFile()
        Dim dataFile As String = Path.Combine(folder, "Interrupted.xad")
        IO.File.Copy(Directory.GetFiles(folder, "*.xad").First(), dataFile)
        shell.Registry.SetValue("DefaultCrashRecoverySettings", dataFile & ",-1;")
        Stubs.AnswerQueue.Enqueue("OK")
        Start()
        Assert.Equal("", shell.Setting("DefaultCrashRecoverySettings"))
        Assert.Equal(dataFile, AppUpdates(1002).Single()(0))
        Assert.Equal(dataFile, AppUpdates(1003).Single()(0))
        Assert.Contains("Run Aborted after UI crashed on port -1", IO.File.ReadAllText(dataFile))
        ' The Data context is handed the file open.
        Assert.NotNull(CType(AppUpdates(1002).Single()(1), Interop.AgtAssayManagement.Assay).Chipset)
    End Sub

    <Fact>
    Public Sub Recovery_AfterAnAcquisitionServerCrash_AbortsTheRunAndRecreatesTheServer()
        Start()
        Connect()
        Dim dataFile As String = StartRunBehindLicenceCheck()
        Dim oldServer As Object = Field("m_DAQ")
        ' The server's process is gone: the context's poll finds its PID no more (the tick is run now
        ' rather than waited for, while the simulated run still goes).
        context.GetType().GetField("m_lDAQPID", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(context, Integer.MaxValue)
        [Call](context, "tmrPollProcess_Tick", Nothing, EventArgs.Empty)
        Assert.NotEmpty(AppUpdates(1013))
        Assert.NotSame(oldServer, Field("m_DAQ"))
        Assert.Same(Field("m_DAQ"), AppUpdates(1013).Single()(0))
        Assert.Contains(AppUpdates(1004), Function(u) CStr(u(0)) = dataFile AndAlso CInt(u(1)) = 2)
        Assert.Equal(0, Pane().ConnectionHandle)
        Assert.False(Pane().IsOnGoingInstRun)
        Assert.Equal(Process.GetCurrentProcess().Id, CInt(Field("m_lDAQPID")))
    End Sub

    <Fact>
    Public Sub FrameworkEvents_AnswerThroughTheirArguments()
        Start()
        Assert.False(CBool(Send(2013, New Object() {Nothing}).GetValue(0)))
        Dim list As Array = Send(2008, Nothing, Nothing)
        Assert.Equal("All Instruments", CType(list.GetValue(0), Array).GetValue(0))
        Assert.Equal(2, CInt(list.GetValue(1)))
        Dim online As Array = CType(Send(1007, New Object() {Nothing}).GetValue(0), Array)
        Assert.Same(Field("m_DAQ"), online.GetValue(0))
        Send(1017, New Object() {Nothing})
        Assert.False(Tree().Enabled)
        Send(1018, New Object() {Nothing})
        Assert.True(Tree().Enabled)
        ' A display-mode change shows the instrument whose one-based index it names.
        Tree().SetFocusedNode(Tree().Nodes(0))
        Send(2001, 1)
        Assert.Same(Tree().Nodes(0).Nodes(0), Tree().FocusedNode)
    End Sub
    <Fact>
    Public Sub DownloadFirmware_AfterTheServersPrompt_ShowsItsProgress()
        Start()
        Connect()
        Dim firmware As String = Path.Combine(folder, "FW_2.3.bin")
        IO.File.WriteAllBytes(firmware, New Byte(10000) {})
        Stubs.AnswerQueue.Enqueue("OK")
        Send(2007, firmware)
        Dim state As Interop.DataAcqServer.IDAQInstrumentState = CType(Field("m_DAQ"), Interop.DataAcqServer.IDAQInstrumentState)
        Dim company As String = Nothing, version As String = Nothing, clamShell As String = Nothing, serial As String = Nothing, name As String = Nothing, product As String = Nothing
        WaitFor(Function()
                    state.GetDetails(Pane().ConnectionHandle, company, version, clamShell, serial, name, product)
                    Return version = "FW_2.3"
                End Function)
        ' Three 4 KB chunks went through the shell's progress bar, which is reset at the end.
        Assert.Equal(3, shell.ProgressBar.Max)
        Assert.Equal(0, shell.ProgressBar.Value)
    End Sub

    <Fact>
    Public Sub DownloadFirmware_Declined_ReportsTheInstrumentError()
        Start()
        Connect()
        Dim firmware As String = Path.Combine(folder, "FW_2.3.bin")
        IO.File.WriteAllBytes(firmware, New Byte(100) {})
        Stubs.AnswerQueue.Enqueue("Cancel")
        Send(2007, firmware)
        WaitFor(Function() Pane().TreeNode.ImageIndex = 7)
    End Sub

    <Fact>
    Public Sub Run_WritesItsOwnDataFileInTheDailyFolder_WhichTheDataContextShowsRunning()
        shell.Registry.SetValue("DailyDirectory", "1")
        Dim data As IAgtUIContext = CType(CreateObject("ZennoFen.CtrlDataContext"), IAgtUIContext)
        shell.AddContext("ZennoFen.CtrlDataContext", data)
        Dim assay As String = IO.File.ReadAllText(assayFile)
        Start()
        Connect()
        ' An error box of the Data context would take this answer.
        Stubs.AnswerQueue.Enqueue("OK")
        Dim dataFile As String = StartRunBehindLicenceCheck()
        Dim answer As String = Nothing
        Assert.True(Stubs.AnswerQueue.TryDequeue(answer))
        Assert.Equal(Path.Combine(folder, "Data"), Path.GetDirectoryName(Path.GetDirectoryName(dataFile)))
        Assert.True(IO.File.Exists(dataFile))
        Assert.Equal(assay, IO.File.ReadAllText(assayFile))
        Assert.True(CBool(CType([Call](data, "FindFileNode", dataFile), TreeListNode).Tag))
        WaitFor(Function() AppUpdates(1004).Any(Function(u) CInt(u(1)) = 3))
    End Sub

    <Fact>
    Public Sub Recovery_OfTwoRuns_LeavesTheMainWindowUsable()
        Dim simulation As String = Directory.GetFiles(folder, "*.xad").First()
        Dim files As String() = {Path.Combine(folder, "First.xad"), Path.Combine(folder, "Second.xad")}
        For Each file As String In files
            IO.File.Copy(simulation, file)
        Next
        shell.Registry.SetValue("DefaultCrashRecoverySettings", files(0) & ",-1;" & files(1) & ",-1;")
        Stubs.AnswerQueue.Enqueue("OK")
        Start()
        Assert.True(shell.Form.Enabled)
        Assert.Equal("", shell.Setting("DefaultCrashRecoverySettings"))
        Assert.Contains("Run Aborted after UI crashed on port -1", IO.File.ReadAllText(files(0)))
        Assert.Contains("Run Aborted after UI crashed on port -1", IO.File.ReadAllText(files(1)))
    End Sub

    <Fact>
    Public Sub OpenAssay_ShowsEachChipTypesImageInTheTree()
        Start()
        ' Demo RNA, cell and lipid assays: the tree's images 10, 2 and 13.
        For Each kind As Tuple(Of String, String, Integer) In {Tuple.Create("CLASS_CELL", "SUBCLASS_CELL_RNA_Nano_Default", 10),
                                                               Tuple.Create("CLASS_CELL", "SUBCLASS_DEFAULT", 2),
                                                               Tuple.Create("CLASS_GLYCAN_ASSAY", "SUBCLASS_LIPID_NSC", 13)}
            Dim file As String = Path.Combine(folder, kind.Item2 & ".xsy")
            IO.File.WriteAllText(file, IO.File.ReadAllText(assayFile).Replace("<Chipset Type=""TYPE_MO""", "<Chipset Type=""ASSAY_RUN""").Replace("DemoMode=""false""", "DemoMode=""true""") _
                .Replace("Class=""CLASS_RNA"" SubClass=""SUBCLASS_RNA_NANO""", "Class=""" & kind.Item1 & """ SubClass=""" & kind.Item2 & """"))
            shell.MenuCommand(13001, file)
            Assert.Equal(file, Pane().AssayFile)
            Assert.Equal(kind.Item3, Pane().TreeNode.ImageIndex)
        Next
    End Sub
End Class
