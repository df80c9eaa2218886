Option Strict Off
Option Explicit On

Namespace Interfaces

    ''' <summary>
    ''' The control's COM source interface. The control raises no events, so it declares none.
    ''' </summary>
    <System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)> Public Interface __CtrMethodContext
    End Interface

    ''' <summary>
    ''' The control's class interface; the control adds no public members of its own.
    ''' </summary>
    Public Interface _CtrMethodContext
    End Interface

    ''' <summary>
    ''' The .NET event interface of __CtrMethodContext, with the same (empty) set of events.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> Public Interface __CtrMethodContext_Event
    End Interface

    ''' <summary>
    ''' Hidden in type libraries and given no class interface, so COM sees only __CtrMethodContext.
    ''' </summary>
    <System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FHidden), System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> Public NotInheritable Class __CtrMethodContext_SinkHelper
        Implements __CtrMethodContext

        Public m_dwCookie As Integer

        ''' <summary>
        ''' Friend, so only this assembly creates helpers.
        ''' </summary>
        Friend Sub New()
        End Sub

    End Class

    Partial Friend NotInheritable Class __CtrMethodContext_EventProvider
        Implements __CtrMethodContext_Event, System.IDisposable

        Private m_aEventSinkHelpers As System.Collections.ArrayList
        Private m_ConnectionPoint As System.Runtime.InteropServices.ComTypes.IConnectionPoint
        Private m_ConnectionPointContainer As System.Runtime.InteropServices.ComTypes.IConnectionPointContainer

        Public Sub New(ByVal connectionPointContainer As Object)
            MyBase.New()
            ' The implicit conversion throws if connectionPointContainer is not an IConnectionPointContainer.
            m_ConnectionPointContainer = connectionPointContainer
        End Sub

        Public Sub Dispose() Implements System.IDisposable.Dispose
            Finalize()
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' This is the only place the helper list is created, so it stays Nothing until Init runs.
        ''' </summary>
        Private Sub Init()
            Dim iid As System.Guid = New System.Guid(New Byte() {&H3F, &H22, &H2E, &HF4, &HB9, &HB5, &H90, &H4E, &HAF, &H5A, &H6, &H6F, &HBF, &H14, &HED, &H3})
            m_ConnectionPointContainer.FindConnectionPoint(iid, m_ConnectionPoint)
            m_aEventSinkHelpers = New System.Collections.ArrayList
        End Sub

    End Class

End Namespace
