Option Strict Off
Option Explicit On
''' <summary>
''' Holds shared instances that VB6-style code reaches without creating its own.
''' </summary>
Friend Module UpgradeSupport
	
	''' <summary>
	''' The following object is for compatibility with VB6 code.
	''' </summary>
	Friend AgtLicenseAccessCProductId_definst As Interop.AgtLicenseAccess.CProductId = New Interop.AgtLicenseAccess.CProductIdClass
End Module
