''' <summary>
''' Locks the application as soon as it is constructed; the lock lasts for the object's lifetime.
''' </summary>
Friend Class ApplicationLock
    Implements IDisposable

    Private mifcTallalorAppContext As Interop.TallalorUIFramework.ITallalorAppContext

    Friend Sub New(ByRef appContext As Interop.TallalorUIFramework.ITallalorAppContext)
        mifcTallalorAppContext = appContext

        mifcTallalorAppContext.LockApp()
    End Sub

    Friend Sub Dispose() Implements IDisposable.Dispose
        Finalize()
        System.GC.SuppressFinalize(Me)
    End Sub

End Class
