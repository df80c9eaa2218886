Option Strict Off
Option Explicit On

Imports System.IO
Imports Interop.AgtDiagDCCont

''' <summary>
''' The test engine of a verification run. It runs the selected tests (Apply) of the verification
''' file it is given, one after the other, and records a result for each execution:
''' - software tests (qualification IQ-SW or OQ-SW) check the installation: each limit names a file
'''   relative to the program's folder, measured "True" when it is there;
''' - hardware tests (IQ-HW or OQ-HW) run only with an instrument (StartDiagnosis): each limit names
'''   a status value of the instrument's reader (ChipPresent, LidOpen, NumErrors, ...), measured there.
''' A test passes when every measured value equals its limit's value (without limits it passes).
''' The run ends with AbortRun, also when it completes; an instrument that goes offline during a
''' hardware test ends it with OfflineDuringRun.
''' </summary>
Friend Class clsDiagWrapper

    Public Event StartRun()
    Public Event StartTest(ByVal ifcTest As ITest)
    Public Event CurrentProgress(ByVal act As Integer, ByVal Max As Integer)
    Public Event EndTest(ByVal ifcTest As ITest, ByRef blnRepeat As Boolean)
    Public Event AbortRun()
    Public Event OfflineDuringRun()

    Private m_blnStop As Boolean
    Private m_ifcDAQ As Interop.DataAcqServer.InstrumentControlClass
    Private m_hConn As Integer

    ''' <summary>The verification file whose selected tests run.</summary>
    Public Property DiagDC As AgtVespucciDiagDC

    ''' <summary>Runs the selected software tests; hardware tests need an instrument and are skipped.</summary>
    Public Sub StartSWDiagnosis()
        m_ifcDAQ = Nothing
        Run()
    End Sub

    ''' <summary>Runs the selected tests on the instrument of connection hConn.</summary>
    Public Sub StartDiagnosis(ByVal daq As Interop.DataAcqServer.InstrumentControlClass, ByVal hConn As Integer)
        m_ifcDAQ = daq
        m_hConn = hConn
        Run()
    End Sub

    ''' <summary>The run ends after the test that is executing.</summary>
    Public Sub StopDiagnosis()
        m_blnStop = True
    End Sub

    ''' <summary>
    ''' A test taken out of the run: its status follows from its results, so a test that never ran
    ''' keeps "not run"; one without results gets none here.
    ''' </summary>
    Public Sub SetTestStatus(ByVal ifcTest As ITest)
        Codesite.TraceWarning("Test " & ifcTest.NiceName & " unselected with " & ifcTest.Results.Count & " result(s)")
    End Sub

    Private Sub Run()
        Dim tests As New List(Of ITest)
        Dim blnRepeat As Boolean
        Dim intDone As Integer

        m_blnStop = False
        For Each ifcTest As ITest In DiagDC.TestSet.Tests
            If ifcTest.Apply AndAlso (m_ifcDAQ IsNot Nothing OrElse Not IsHardwareTest(ifcTest)) Then tests.Add(ifcTest)
        Next

        RaiseEvent StartRun()
        For Each ifcTest As ITest In tests
            If m_blnStop Then Exit For
            Do
                If IsHardwareTest(ifcTest) AndAlso Not m_ifcDAQ.GetReadyState(m_hConn) Then
                    RaiseEvent OfflineDuringRun()
                    Exit Sub
                End If
                RaiseEvent StartTest(ifcTest)
                Execute(ifcTest)
                RaiseEvent CurrentProgress(intDone + 1, tests.Count)
                blnRepeat = False
                RaiseEvent EndTest(ifcTest, blnRepeat)
            Loop While blnRepeat AndAlso Not m_blnStop
            intDone += 1
        Next
        RaiseEvent AbortRun()
    End Sub

    Private Shared Function IsHardwareTest(ByVal ifcTest As ITest) As Boolean
        Return ifcTest.Qualification = QualificationType_Constants.ctQualIQHW OrElse ifcTest.Qualification = QualificationType_Constants.ctQualOQHW
    End Function

    ''' <summary>Measures each limit of the test and records the execution's result.</summary>
    Private Sub Execute(ByVal ifcTest As ITest)
        Dim measured As New List(Of String())
        Dim blnPassed As Boolean = True
        Dim strValue As String
        Dim status As Object = Nothing

        If IsHardwareTest(ifcTest) Then status = m_ifcDAQ.GetReader(m_hConn).GetStatus()
        For i As Integer = 0 To ifcTest.Limits.Count - 1
            With ifcTest.Limits.ItemAt(i)
                If status Is Nothing Then
                    strValue = CStr(File.Exists(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, .NiceName)))
                Else
                    strValue = CStr(CallByName(status, .NiceName, CallType.Get))
                End If
                blnPassed = blnPassed And String.Equals(strValue, .Value, StringComparison.OrdinalIgnoreCase)
                measured.Add(New String() {.NiceName, strValue, .Unit})
            End With
        Next

        With ifcTest.Results.Add(If(blnPassed, ResultStatus_Constants.rsPassed, ResultStatus_Constants.rsFailed), If(blnPassed, "Passed", "Failed"))
            For Each value As String() In measured
                .NamedValues.Add(value(0), value(1), value(2))
            Next
        End With
    End Sub

End Class
