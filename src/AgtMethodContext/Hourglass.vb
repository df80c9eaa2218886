Partial Public Class Hourglass
    Implements IDisposable
    ''' <summary>
    ''' Sets the wait cursor; Dispose sets the default cursor again.
    ''' </summary>
    Public Sub New()
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Finalize()
        GC.SuppressFinalize(Me)
    End Sub

    Protected Overrides Sub Finalize()
        Cursor.Current = System.Windows.Forms.Cursors.Default
        MyBase.Finalize()
    End Sub
End Class
