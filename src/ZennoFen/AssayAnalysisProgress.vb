Imports Interop.AgtAssayManagement
Imports Interop.AgtUIFramework

''' <summary>
''' Passes assay events on to the host interface: analysis start and finish status, plus progress
''' bar and status text.
''' </summary>
Friend Class AssayAnalysisProgress
    Implements IDisposable

    ''' <summary>
    ''' WithEvents links the Handles clauses below to this field, so events come only from the assay
    ''' given to New.
    ''' </summary>
    Private WithEvents mclsAssay As Assay

    Private mifcAgtUIFWInteraction As IAgtUIFWInteraction
    Private mifcAgtUIFramework As IAgtUIFramework


    Private mstrFileName As String
    Private mblnSavingFile As Boolean
    Private mblnDisable As Boolean

    '*****************************************************************
    'SUB Name				: New
    '
    'Description			: This subroutine is used
    '						  to intialize module level variables.
    '
    '*****************************************************************
    Public Sub New(ByVal clsAssay As Assay, ByVal strFileName As String, ByVal ifcUIFWInteraction As IAgtUIFWInteraction, ByVal ifcUIFramework As IAgtUIFramework)
        mclsAssay = clsAssay

        mifcAgtUIFWInteraction = ifcUIFWInteraction
        mifcAgtUIFramework = ifcUIFramework

        ' The name is stored after TruncatePath with 40, and the status text applies TruncatePath
        ' with 30 on top of that.
        mstrFileName = TruncatePath(strFileName, 40)
    End Sub

    Public Sub Dispose() Implements System.IDisposable.Dispose

        Finalize()
        GC.SuppressFinalize(Me)

    End Sub

    ''' <summary>
    ''' Releasing the object stops it from passing on the assay's events.
    ''' </summary>
    Protected Overrides Sub Finalize()
        mclsAssay = Nothing
        MyBase.Finalize()
    End Sub


    Friend WriteOnly Property Disable() As Boolean
        Set(ByVal newValue As Boolean)
            mblnDisable = newValue
        End Set
    End Property

    '*****************************************************************
    'SUB Name				: mclsAssay_AnalysisFinished
    '
    'Description			: This subroutine is called
    '						  after analysis is done.
    '
    'Parameters     		: WellID: Integer
    '*****************************************************************
    Private Sub mclsAssay_AnalysisFinished(ByVal WellID As Integer) Handles mclsAssay.AnalysisFinished

        Try
            Dim paramValue As System.Array
            ' Update takes its arguments as a one-element Object array. True here marks analysis
            ' as finished.
            paramValue = System.Array.CreateInstance(GetType(Object), 1)

            paramValue(0) = True
            mifcAgtUIFramework.Update(AgtUIFrameworkCommand.Command_SetAnalysisStatus, paramValue)


        Catch ex As Exception
            ' The error is shown, not rethrown, so a failure in the host interface does not pass
            ' back into the assay that raised the event.
            ShowError(ex)
        End Try
    End Sub

    '*****************************************************************
    'SUB Name				: mclsAssay_AnalysisStarted
    '
    'Description			: This subroutine is called
    '						  after the analysis is started.
    '
    'Parameters     		: WellID: Integer
    '*****************************************************************
    Private Sub mclsAssay_AnalysisStarted(ByVal WellID As Integer) Handles mclsAssay.AnalysisStarted

        Try

            Dim paramValue As System.Array
            paramValue = System.Array.CreateInstance(GetType(Object), 1)

            ' False marks analysis as running. The finish handler sends True.
            paramValue(0) = False
            mifcAgtUIFramework.Update(AgtUIFrameworkCommand.Command_SetAnalysisStatus, paramValue)


        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    ' EnterSampleRun and ExistSample Run event comes from the liquid handling operation for Separation Assay
    '*****************************************************************
    'SUB Name				: mclsAssay_EnterSampleRun
    '
    'Description			: This subroutine is called after entering the Sample Run.
    '
    'Parameters     		: WellID: Integer
    '*****************************************************************
    Private Sub mclsAssay_EnterSampleRun(ByVal WellID As Integer) Handles mclsAssay.EnterSampleRun

    End Sub

    '*****************************************************************
    'SUB Name				: mclsAssay_ExitSampleRun
    '
    'Description			: This subroutine is called after exiting the Sample Run.
    '
    'Parameters     		: WellID: Integer
    '*****************************************************************
    Private Sub mclsAssay_ExitSampleRun(ByVal WellID As Integer) Handles mclsAssay.ExitSampleRun

    End Sub

    '*****************************************************************
    'SUB Name				: mclsAssay_ProgessTask
    '
    'Description			: This subroutine is called on every data
    '						  point during analysis.
    '						  Every value is displayed on the status bar as a
    '						  percentage of total values to be processed.
    '
    'Parameters     		: Value: Integer
    '						  Max:   Integer
    '*****************************************************************
    Private Sub mclsAssay_ProgessTask(ByVal Value As Integer, ByVal Max As Integer) Handles mclsAssay.ProgessTask

        Try
            ' When disabled, both the status text and the progress bar are left as they are, so a
            ' partly filled bar stays at its last value.
            If mblnDisable Then
                Return
            End If

            With mifcAgtUIFWInteraction
                If mblnSavingFile Then
                    .StatusBar.Text = String.Format("Saving {0}...", TruncatePath(mstrFileName, 30))
                Else
                    .StatusBar.Text = String.Format("Analyzing {0}...", TruncatePath(mstrFileName, 30))
                End If

                ' DoEvents handles pending window messages so the status text paints while
                ' analysis keeps raising this event. Other UI events may also run here.
                System.Windows.Forms.Application.DoEvents()

                ' Reaching Max ends the run, so the bar goes back to 0 and the status text is
                ' cleared instead of showing a full bar.
                If Value = Max Then
                    .ProgressBar.Value = 0
                    .StatusBar.Text = ""
                Else
                    .ProgressBar.Max = Max
                    ' The bar runs one step ahead of Value. With Max 10, Value 0 shows 1 and Value
                    ' 9 shows 10, because Value equal to Max takes the reset branch.
                    .ProgressBar.Value = Value + 1
                End If
            End With
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

End Class
