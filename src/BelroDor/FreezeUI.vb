Option Strict Off
Option Explicit On

''' <summary>
''' Freezes the framework's main menu and the UI components while a run starts, stops or ends;
''' Dispose unfreezes what Freeze froze.
''' </summary>
Friend Class FreezeUI
    Implements IDisposable

    Private ReadOnly m_ifcFramework As Interop.AgtUIFramework.IAgtUIFramework
    Private ReadOnly m_ifcContainer As Interop.AgtUIFramework.IAgtUIContainer
    ''' <summary>
    ''' Identifies this component to the container in the lock or unlock notification that SetFrozen
    ''' sends.
    ''' </summary>
    Private ReadOnly m_lngCookie As Integer
    ''' <summary>
    ''' Guards Freeze and UnFreeze so that each sends notifications only on a real change; calling
    ''' Freeze twice, or UnFreeze before Freeze, sends nothing.
    ''' </summary>
    Private m_blnFrozen As Boolean

    Public Sub New(ByVal framework As Interop.AgtUIFramework.IAgtUIFramework, ByVal container As Interop.AgtUIFramework.IAgtUIContainer, ByVal cookie As Integer)
        m_ifcFramework = framework
        m_ifcContainer = container
        m_lngCookie = cookie
    End Sub

    Public ReadOnly Property IsFrozen As Boolean
        Get
            Return m_blnFrozen
        End Get
    End Property

    Public Sub Freeze()
        If m_blnFrozen Then Exit Sub
        m_blnFrozen = True
        SetFrozen(True)
    End Sub

    Public Sub UnFreeze()
        If Not m_blnFrozen Then Exit Sub
        m_blnFrozen = False
        SetFrozen(False)
    End Sub

    Private Sub SetFrozen(ByVal blnFrozen As Boolean)
        ' The two events take opposite flags: freezing sends False (disable) for the main menu and
        ' True (lock) to the UI components, and unfreezing sends the reverse.
        Dim args As Object = New Object() {Not blnFrozen}
        m_ifcFramework.Update(AgtVespucciEventTypes.eUIFW_EVENT_ENABLE_OR_DISABLE_MAIN_MENU, args)
        m_ifcContainer.NotifyUIComp(m_lngCookie, AgtVespucciEventTypes.eUIFW_EVENT_LOCK_UNLOCK_UI, New Object() {blnFrozen})
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' UnFreeze returns early when nothing is frozen, so a Using block around Freeze restores
        ' the UI on any exit, and a second Dispose does nothing.
        UnFreeze()
    End Sub
End Class
