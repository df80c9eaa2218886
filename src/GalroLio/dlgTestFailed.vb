' Asks the user what to do after a named test fails, and reports the choice as a number. Each
' button sets exactly one of three flags, then hides and closes the form. Response turns those
' flags into 1 for repeat, 2 for abort or 3 for continue. InstrunetOfflineDuringRun leaves abort
' as the only button that can still be used.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Friend Class dlgTestFailed
    Private m_blnIsRepeat As Boolean
    Private m_blnIsAbort As Boolean
    Private m_blnIsContinue As Boolean
    Private m_strTestCaption As String

    ''' <summary>
    ''' Checks run in order, so a later flag wins. If only repeat is set, the result is 1. If abort
    ''' is then also set, as InstrunetOfflineDuringRun does, the result becomes 2. With no flag set,
    ''' the Integer default 0 is returned.
    ''' </summary>
    Public ReadOnly Property Response() As Integer
        Get
            If m_blnIsRepeat Then
                Response = 1
            End If

            If m_blnIsAbort Then
                Response = 2
            End If

            If m_blnIsContinue Then
                Response = 3
            End If
        End Get
    End Property

    Public WriteOnly Property TestCaption() As String
        Set(ByVal Value As String)
            m_strTestCaption = Value
            ' Chr(13) puts the question on its own line below the failed test's caption.
            Me.lblError.Text = m_strTestCaption & " failed!" & Chr(13) & "Do you want to re-perform?"
        End Set
    End Property

    Public Sub InstrunetOfflineDuringRun()
        cmdRepeat.Enabled = False
        cmdContinue.Enabled = False
        ' The other flags are not cleared here. Response still gives 2 unless continue is set.
        m_blnIsAbort = True
    End Sub

    Private Sub cmdAbort_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAbort.Click
        Try
            m_blnIsRepeat = False
            m_blnIsAbort = True
            m_blnIsContinue = False

            ' Hide runs before Close, so the form leaves the screen first.
            Me.Hide()

            Me.Close()

        Catch exc As Exception
            ShowError(exc)
        End Try
    End Sub

    Private Sub cmdContinue_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdContinue.Click
        Try
            m_blnIsRepeat = False
            m_blnIsAbort = False
            m_blnIsContinue = True

            Me.Hide()

            Me.Close()

        Catch exc As Exception
            ShowError(exc)
        End Try
    End Sub

    Private Sub cmdRepeat_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRepeat.Click
        Try
            m_blnIsRepeat = True
            m_blnIsAbort = False
            m_blnIsContinue = False

            Me.Hide()

            Me.Close()

        Catch exc As Exception
            ShowError(exc)
        End Try
    End Sub
End Class
