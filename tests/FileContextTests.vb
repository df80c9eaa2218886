''' <summary>
''' The file jobs that the Data and the Assay context do alike (save, undo, save prompt, close dialog, secure
''' save, page setup, a missing file), each run by both contexts' test classes on copies of their own shipped file.
''' </summary>
Public MustInherit Class FileContextTests
    Inherits ContextFixture

    ''' <summary>
    ''' The context's file kind with its dot; CopyFile appends it, so a copy named "save" becomes
    ''' "save.xsy" for the Assay context, and the missing-file test builds its path with it.
    ''' </summary>
    Private ReadOnly extension As String

    ''' <summary>extension: the context's file kind (".xad", ".xsy").</summary>
    Protected Sub New(ByVal progId As String, ByVal folderPrefix As String, ByVal extension As String, ByVal ParamArray exitAnswers() As String)
        MyBase.New(progId, folderPrefix, exitAnswers)
        Me.extension = extension
    End Sub

    ''' <summary>A menu command of the context, as the shell sends it, and what the context does after it.</summary>
    Protected MustOverride Sub Menu(ByVal id As Integer, ByVal ParamArray args() As Object)

    ''' <summary>A copy of the shipped file of the context's kind.</summary>
    Private Function CopyFile(ByVal name As String) As String
        ' CopyShipped takes the first shipped file that matches the pattern, in name order, so
        ' both copies in one test start from the same content.
        Return CopyShipped("*" & extension, name & extension)
    End Function

    <Fact>
    Public Sub SaveCommitsTheChangesAndStartsANewTransaction()
        Dim file As String = CopyFile("save")
        Start()
        ' Start comes first because Menu reaches only the context the shell has entered; 13001
        ' then opens the copy in it.
        Menu(13001, file)
        Rename("Saved sample")
        Assert.True(IsDirty())

        Menu(9)

        Assert.False(IsDirty())
        Assert.Equal("Saved sample", SavedSampleName(file))
        ' A rename after the save must mark the file dirty again, which shows that change tracking
        ' resumed after the commit.
        Rename("Next change")
        Assert.True(IsDirty())
    End Sub

    <Fact>
    Public Sub UndoRollsTheChangesBack()
        Dim file As String = CopyFile("undo")
        Start()
        Menu(13001, file)
        ' The name is read before the rename so that the undo can be checked against the value on
        ' disk.
        Dim saved As String = CStr(FirstSample(CurrentAssay()).Name)
        Rename("Undone")

        Menu(78)

        Assert.False(IsDirty())
        Assert.Equal(saved, CStr(FirstSample(CurrentAssay()).Name))
        Rename("Tracked again")
        Assert.True(IsDirty())
    End Sub

    <Fact>
    Public Sub SaveInSecureModeIsSignedAndMakesANewVersion()
        Dim file As String = CopyFile("secure")
        Start(secure:=True)
        Menu(13001, file)
        Dim version As Integer = CInt(CurrentAssay().Version)
        Rename("Signed")

        ' The signature dialog takes its answer from the queue as one string of three
        ' semicolon-separated parts; the third part is the text that the version info must contain
        ' afterwards.
        Stubs.AnswerQueue.Enqueue(Environment.UserName & ";secret;checked")
        Menu(9)

        Assert.False(IsDirty())
        Assert.Equal("Signed", SavedSampleName(file))
        Assert.True(CInt(CurrentAssay().Version) > version)
        Assert.Contains("checked", CStr(CurrentAssay().VersionInfo.xml))
    End Sub

    <Fact>
    Public Sub CancelInTheSavePromptKeepsTheFileOpenAndChanged()
        Dim file As String = CopyFile("cancel")
        Start()
        Menu(13001, file)
        Rename("Kept")

        ' Cancel answers the save prompt and OK any box that follows; the empty queue at the end
        ' shows that both were taken.
        Stubs.AnswerQueue.Enqueue("Cancel")
        Stubs.AnswerQueue.Enqueue("OK")
        Menu(15)

        Assert.Equal({file}, OpenFiles())
        Assert.True(IsDirty())
        Assert.Equal("Kept", CStr(FirstSample(CurrentAssay()).Name))
        Assert.False(Stubs.AnswerQueue.TryDequeue(Nothing))
    End Sub

    <Fact>
    Public Sub CloseAllSavesTheChangedFilesWhenTheCloseDialogSaysYes()
        Dim first As String = CopyFile("all1")
        Dim second As String = CopyFile("all2")
        Start()
        Menu(13001, first)
        Rename("First")
        Menu(13001, second)
        Rename("Second")

        ' One Yes answers the close dialog for both changed files, so both renames must reach
        ' disk.
        Stubs.AnswerQueue.Enqueue("Yes")
        Menu(50)

        Assert.Empty(OpenFiles())
        Assert.Equal("First", SavedSampleName(first))
        Assert.Equal("Second", SavedSampleName(second))
    End Sub

    <Fact>
    Public Sub CancelInTheCloseDialogClosesNothing()
        Dim file As String = CopyFile("keep")
        Start()
        Menu(13001, file)
        Rename("Changed")

        Stubs.AnswerQueue.Enqueue("Cancel")
        Menu(50)

        Assert.Equal({file}, OpenFiles())
        Assert.True(IsDirty())
    End Sub

    <Fact>
    Public Sub PageSetupKeepsTheChosenOrientation()
        Start()
        ' The page setup dialog reads the orientation from the queue.
        Stubs.AnswerQueue.Enqueue("Landscape")
        Menu(12)
        Assert.Equal("Landscape", shell.Setting("ReportOrientation"))
    End Sub

    <Fact>
    Public Sub AMissingFileIsReportedAndNotCreated()
        Dim missing As String = Path.Combine(folder, "missing" & extension)
        Start()
        ' OK answers the error box, and its being taken shows that the missing file was reported.
        Stubs.AnswerQueue.Enqueue("OK")
        Menu(13001, missing)

        Assert.False(Stubs.AnswerQueue.TryDequeue(Nothing))
        Assert.False(File.Exists(missing))
        Assert.Empty(OpenFiles())
    End Sub
End Class
