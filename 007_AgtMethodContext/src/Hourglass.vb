Partial Public Class Hourglass
    Implements IDisposable
    ''' <summary>
    ''' Sets the wait cursor; nothing in this class restores the previous one.
    ''' </summary>
    Public Sub New()
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Finalize()
        GC.SuppressFinalize(Me)
    End Sub
End Class
