''' <summary>
''' Keeps the application locked while an instance lives: the constructor calls LockApp, and Dispose
''' runs the finalizer body to call UnlockApp and then suppresses finalization, so a Using block
''' holds the lock for its body.
''' </summary>
Friend Class ApplicationLock
    Implements IDisposable

    Private mifcAgtAppContext As Interop.AgtUIFramework.IAgtAppContext

    Friend Sub New(ByRef appContext As Interop.AgtUIFramework.IAgtAppContext)
        mifcAgtAppContext = appContext

        mifcAgtAppContext.LockApp()
    End Sub

    Friend Sub Dispose() Implements IDisposable.Dispose
        Finalize()
        System.GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Releasing the lock unlocks the application again.
    ''' </summary>
    Protected Overrides Sub Finalize()
        mifcAgtAppContext.UnlockApp()
        MyBase.Finalize()
    End Sub

End Class
