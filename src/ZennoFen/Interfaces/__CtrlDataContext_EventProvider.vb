' Holds a COM connection-point container and, once Init has found the connection point for the
' event interface, keeps a list of sink helpers so that each can later be unadvised by its cookie.
' Dispose runs the same cleanup as the finalizer and then suppresses finalization, so the unadvise
' pass runs once per object. The sink helper class carries only the cookie that identifies its
' advise.
Option Strict Off
Option Explicit On

Namespace Interfaces

#Region " Source Provider Sink Helper class "
    Friend NotInheritable Class __CtrlDataContext_EventProvider
        Implements __CtrlDataContext_Event, IDisposable
        Dim m_aEventSinkHelpers As System.Collections.ArrayList
        Dim m_ConnectionPoint As System.Runtime.InteropServices.ComTypes.IConnectionPoint
        Dim m_ConnectionPointContainer As System.Runtime.InteropServices.ComTypes.IConnectionPointContainer

        ''' <summary>
        ''' With Option Strict Off, the Object argument is converted implicitly to the container
        ''' interface, so an object that does not implement it fails at run time.
        ''' </summary>
        Public Sub New(ByVal connectionPointContainer As Object)
            MyBase.New()
            m_ConnectionPointContainer = connectionPointContainer
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Me.Finalize()
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Disconnects every sink helper that is still advised on the connection point.
        ''' </summary>
        Protected Overrides Sub Finalize()
            ' m_ConnectionPoint is set only in Init, together with the helper list, so whenever
            ' this check passes the list exists to be walked.
            If Not m_ConnectionPoint Is Nothing Then
                For Each helper As __CtrlDataContext_SinkHelper In m_aEventSinkHelpers
                    m_ConnectionPoint.Unadvise(helper.m_dwCookie)
                Next
                m_aEventSinkHelpers.Clear()
                ' Clearing the list and the connection point makes a repeated call do nothing.
                m_ConnectionPoint = Nothing
            End If
            MyBase.Finalize()
        End Sub

        Private Sub Init()
            Dim connectionPoint As System.Runtime.InteropServices.ComTypes.IConnectionPoint
            connectionPoint = Nothing
            ' The sixteen bytes form the Guid of the event interface that is passed to
            ' FindConnectionPoint.
            Dim iidBytes As Byte() = New Byte(15) {}
            iidBytes(0) = &H16
            iidBytes(1) = &HB1
            iidBytes(2) = &H1E
            iidBytes(3) = &H29
            iidBytes(4) = &H73
            iidBytes(5) = &HEA
            iidBytes(6) = &HB6
            iidBytes(7) = &H48
            iidBytes(8) = &HA1
            iidBytes(9) = &HB1
            iidBytes(10) = &H90
            iidBytes(11) = &H7F
            iidBytes(12) = &HCE
            iidBytes(13) = 192
            iidBytes(14) = 21
            iidBytes(15) = 205
            Dim IID_ICtrlDataContext_Event As New Guid(iidBytes)
            m_ConnectionPointContainer.FindConnectionPoint(IID_ICtrlDataContext_Event, connectionPoint)
            m_ConnectionPoint = connectionPoint
            m_aEventSinkHelpers = New System.Collections.ArrayList
        End Sub
    End Class
#End Region 'Source Provider Sink Helper class 

    <System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FHidden), System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
        Public NotInheritable Class __CtrlDataContext_SinkHelper
        Implements __CtrlDataContext
        Public Sub New()
            MyBase.New()
        End Sub
        ''' <summary>
        ''' This holds the cookie returned when the helper was advised, and the provider's cleanup
        ''' passes it to Unadvise.
        ''' </summary>
        Public m_dwCookie As Integer
    End Class
End Namespace
