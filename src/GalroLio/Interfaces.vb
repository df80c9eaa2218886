' Declares COM event helpers nested in Interfaces: a hidden sink helper that only holds a
' connection cookie, and an event provider built around an IConnectionPointContainer. The
' provider's constructor only casts and stores the container. Init then finds the connection point
' for a fixed interface ID and creates the sink-helper list, so both stay Nothing until Init has
' run.
Option Explicit On 
Imports System
Imports System.Runtime.InteropServices
Partial Public Class Interfaces

	''' <summary>
	''' With no generated class interface and a hidden type-library entry, this type is exposed to
	''' COM only through the interface it implements.
	''' </summary>
	<ClassInterfaceAttribute(ClassInterfaceType.None), _
	 TypeLibType(TypeLibTypeFlags.FHidden)> _
	 Public NotInheritable Class __ctrlValidation_SinkHelper
		Implements Interfaces.__ctrlValidation

		Friend Sub New()
		End Sub

		''' <summary>
		''' Holds the cookie that identifies a connection point registration.
		''' </summary>
		Public Property Cookie() As Integer
			Get
				Return m_dwCookie
			End Get
			Set(ByVal Value As Integer)
				m_dwCookie = Value
			End Set
		End Property


		Private m_dwCookie As Integer
	End Class

	' Helper class
	'////////////////////////////////////////////////////////////////////////////
	Public NotInheritable Class __ctrlValidation_EventProvider
		Implements Interfaces.__ctrlValidation_Event, IDisposable

		''' <summary>
		''' Created in Init, not in the constructor.
		''' </summary>
		Private m_aEventSinkHelpers As System.Collections.ArrayList
		Private m_ConnectionPoint As System.Runtime.InteropServices.ComTypes.IConnectionPoint
		Private m_ConnectionPointContainer As System.Runtime.InteropServices.ComTypes.IConnectionPointContainer

		Public Sub New(ByVal connectionPointContainer As Object)
			' CType throws if the object does not implement IConnectionPointContainer, so
			' construction fails early for a wrong object.
			m_ConnectionPointContainer = CType(connectionPointContainer, System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)
		End Sub

		Private Sub Init()
			' These 16 bytes go to the Guid constructor and give the interface ID looked up below.
			Dim g() As Byte = New Byte() {218, 110, 202, 205, 126, 9, 169, 74, 170, 85, 227, 210, 169, 164, 113, 0}
			Dim iid As New Guid(g)

			Dim cpLocal As System.Runtime.InteropServices.ComTypes.IConnectionPoint = Nothing

			' The connection point comes back through the ByRef argument.
			m_ConnectionPointContainer.FindConnectionPoint(iid, cpLocal)
			m_ConnectionPoint = cpLocal
			m_aEventSinkHelpers = New System.Collections.ArrayList
		End Sub

		''' <summary>
		''' Only suppresses finalization; the connection point and list are left as they are.
		''' </summary>
		Public Sub Dispose() Implements IDisposable.Dispose
			GC.SuppressFinalize(Me)
		End Sub
	End Class

End Class
