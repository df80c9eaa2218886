Option Strict Off
Option Explicit On
''' <summary>
''' Holds shared instances that VB6-style code reaches without creating its own.
''' </summary>
Friend Module UpgradeSupport
	
	''' <summary>
	''' The following object is for compatibility with VB6 code.
	''' </summary>
	Friend TallalorLicenseAccessCProductId_definst As Interop.TallalorLicenseAccess.CProductId = New Interop.TallalorLicenseAccess.CProductIdClass
End Module
