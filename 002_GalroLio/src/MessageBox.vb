''' <summary>
''' The message boxes of this context. An answer queued for the shell (Stubs.AnswerQueue: OK,
''' Cancel, Yes, No, ...) is taken first, as the shell's own message box takes it, so that a
''' command file or a test runs on without a click; otherwise the Windows Forms box is shown.
''' </summary>
Friend NotInheritable Class MessageBox
    Public Shared Function Show(ByVal text As String, ByVal caption As String, ByVal buttons As MessageBoxButtons, ByVal icon As MessageBoxIcon) As DialogResult
        Dim strAnswer As String = Nothing
        If Stubs.AnswerQueue.TryDequeue(strAnswer) Then
            Return CType([Enum].Parse(GetType(DialogResult), strAnswer, True), DialogResult)
        End If
        Return System.Windows.Forms.MessageBox.Show(text, caption, buttons, icon)
    End Function
End Class
