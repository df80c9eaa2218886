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

    ''' <summary>
    ''' Releasing the hourglass gives the control its default cursor back.
    ''' </summary>
    Protected Overrides Sub Finalize()
        Me.control.Cursor = Cursors.Default
        MyBase.Finalize()
    End Sub
End Class
