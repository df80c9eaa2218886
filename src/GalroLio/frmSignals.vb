' Resets the hosted graph control each time the signals form loads and again when it closes. Both
' handlers get the graph interface from the control's GetOcx. Any error is shown through ShowError
' and is not rethrown.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Friend Class frmSignals

    Private Sub frmSignals_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Try
            Dim agtGraph As Interop.AgtGraphInterface.IAgtGraph

            ' GetOcx returns the underlying control, which is assigned to the IAgtGraph interface.
            agtGraph = Me.cntlSignals.GetOcx()
            agtGraph.Reset()
        Catch exc As Exception
            ShowError(exc)
        End Try
    End Sub

    Private Sub frmSignals_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Try
            Dim agtGraph As Interop.AgtGraphInterface.IAgtGraph

            agtGraph = Me.cntlSignals.GetOcx()
            agtGraph.Reset()
            ' Clears the local reference after the reset at close.
            agtGraph = Nothing
        Catch exc As Exception
            ShowError(exc)
        End Try
    End Sub
End Class
