Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.ComTypes

Namespace Interfaces
#Region "Event sink helper coclass code"
    ''' <summary>
    '''  Represents an instance of a sink helper
    ''' </summary>
    ''' <remarks></remarks>
    <ClassInterfaceAttribute(ClassInterfaceType.None)> _
    <TypeLibTypeAttribute(TypeLibTypeFlags.FHidden)> _
    Public NotInheritable Class __ctrlInstContext_SinkHelper
        Implements __ctrlInstContext

        ''' <summary>
        ''' Under COM connection-point rules, a sink is disconnected by passing the cookie that
        ''' Advise returned to Unadvise; this field is where the sink keeps it.
        ''' </summary>
        Public m_dwCookie As Integer

        Friend Sub New()
        End Sub
    End Class
#End Region

#Region " EventProvider - manages connection points "
    ''' <summary>
    '''  Implements type safe connections using connection points
    ''' </summary>
    ''' <remarks></remarks>
    Friend NotInheritable Class __ctrlInstContext_EventProvider
        Implements __ctrlInstContext_Event, IDisposable

        ''' <summary>
        '''  Maintains the SinkHelper list
        ''' </summary>
        ''' <remarks></remarks>
        Private m_aEventSinkHelpers As ArrayList

        ''' <summary>
        '''  Represents the connection point for our events
        ''' </summary>
        ''' <remarks></remarks>
        Private m_ConnectionPoint As IConnectionPoint

        Private m_ConnectionPointContainer As IConnectionPointContainer

        ''' <summary>
        '''  Construct an instance, caching away the Connection Point
        '''  Container
        ''' </summary>
        ''' <param name="connectionPointContainer"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal connectionPointContainer As Object)
            ' Throws InvalidCastException if connectionPointContainer does not implement IConnectionPointContainer.
            ' The connection point itself is looked up later, in Init.
            m_ConnectionPointContainer = CType(connectionPointContainer, IConnectionPointContainer)

        End Sub

        ''' <summary>
        ''' Find the connection point on the first call
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub Init()
            'Find the connection point, cache it away
            Dim ConnectionPoint As IConnectionPoint = Nothing
            ' The GUID bytes must equal the event interface's IID. If the container has no
            ' connection point for it, the failing HRESULT surfaces as a COMException.
            m_ConnectionPointContainer.FindConnectionPoint(New Guid(New Byte() {CByte(&HD8), CByte(&HB2), CByte(&H43), CByte(&H52), CByte(&HDA), CByte(&H4E), CByte(&HB1), CByte(&H42), CByte(&H8B), CByte(&H1F), CByte(&HC9), CByte(&H69), CByte(&HA7), CByte(&H4C), CByte(&H3), CByte(&HF9)}), ConnectionPoint)
            m_ConnectionPoint = ConnectionPoint
            ' Each run of Init starts with a new, empty sink list.
            m_aEventSinkHelpers = New ArrayList()
        End Sub

        ''' <summary>
        ''' Disposes the provider
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub Dispose() Implements IDisposable.Dispose
            MyBase.Finalize()
            GC.SuppressFinalize(Me)
        End Sub
    End Class
#End Region
End Namespace
