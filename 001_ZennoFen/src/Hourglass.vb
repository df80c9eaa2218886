Imports System.Windows.Forms

Friend Class Hourglass
    Implements IDisposable

    Private control As System.Windows.Forms.Control

    Friend Sub New(ByRef control As Control)
        Me.control = control
        ' A Nothing control throws a NullReferenceException here.
        Me.control.Cursor = Cursors.WaitCursor
    End Sub

    Friend Sub Dispose() Implements IDisposable.Dispose
        Finalize()
        GC.SuppressFinalize(Me)
    End Sub
End Class
