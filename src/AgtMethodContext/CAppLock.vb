' Keeps the host application locked from construction until Dispose or finalization, for use in a
' Using block.
Option Strict Off
Option Explicit On

Friend Class CAppLock
	Implements System.IDisposable
	
	Private mifcAgtAppContext As Interop.AgtUIFramework.IAgtAppContext
	
	Public Sub New(ByRef ifcAgtAppContext As Interop.AgtUIFramework.IAgtAppContext)
		mifcAgtAppContext = ifcAgtAppContext
		mifcAgtAppContext.LockApp()
	End Sub
	
	
	Public Sub Dispose() Implements System.IDisposable.Dispose
		' Unlocks directly; suppressing finalization afterwards stops a second unlock on
		' collection.
		Finalize()
		System.GC.SuppressFinalize(Me)
	End Sub

	''' <summary>
	''' Releasing the object unlocks the host application again.
	''' </summary>
	Protected Overrides Sub Finalize()
		mifcAgtAppContext.UnlockApp()
		MyBase.Finalize()
	End Sub
End Class
