' Turns on the application-wide wait cursor when created; Dispose runs Finalize and then
' suppresses further finalization.
Option Explicit On

Imports System.Windows.Forms.Cursors
Class Hourglass
    Implements IDisposable
    Friend Sub New()
        Application.UseWaitCursor = True
    End Sub
    Friend Sub Dispose() Implements IDisposable.Dispose
        Finalize()
        GC.SuppressFinalize(Me)
    End Sub
End Class
