' Wraps one data-container transaction, identified by an integer ID, so callers can begin, commit
' or roll it back and hear about it through events. Initialize must be called first. It stores the
' container and the ID, then asks the container whether that ID is already running. If so, the
' transaction is marked external, and Begin, Commit and Rollback never touch the container but
' still raise their events. A new instance has ID -1, which also turns every container call into a
' no-op. Disposal or finalization rolls back only a transaction this object began itself.
Option Explicit On

Partial Friend Class CDCTransactn
    Implements IDisposable
    '********************************************************
    'Constants
    '********************************************************
    Private Const INVALID_TRANSACTION_ID As Integer = -1

    '********************************************************
    'Variables
    '********************************************************
    Private mifcAgtVespucciDC As Interop.AgtDataContainer.IAgtVespucciDC
    ''' <summary>
    ''' True between a Begin that reached the container and the matching Commit or Rollback, or from
    ''' Initialize on when the container already reports the ID as started.
    ''' </summary>
    Private mblnTransactionActive As Boolean
    ''' <summary>
    ''' When True, the container transaction is owned elsewhere, so this object never begins,
    ''' commits or rolls it back.
    ''' </summary>
    Private mblnExternalTransaction As Boolean
    Private mlngTransactionID As Integer

    '********************************************************
    'Events
    '********************************************************
    Public Event TransactionStarted()
    Public Event TransactionFinished()
    Public Event TransactionCanceled()

    '********************************************************
    'Public Subs
    '********************************************************
    Public Sub Initialize(ByRef ifcAgtVespucciDC As Interop.AgtDataContainer.IAgtVespucciDC, ByVal lngTransactionID As Integer, Optional ByVal blnExternalTransaction As Boolean = False)
        mifcAgtVespucciDC = ifcAgtVespucciDC
        mlngTransactionID = lngTransactionID
        'Managed extensions do not keep track of active transactions, fake it
        If mifcAgtVespucciDC.TransactionStarted(mlngTransactionID) Then
            'managed extensions already started transaction
            mblnTransactionActive = True
            'so we shouldn't start or commit/rollback it later
            mblnExternalTransaction = True
        Else
            ' The transaction is not yet running, so the caller's flag decides whether this object
            ' may later begin and end it.
            mblnTransactionActive = False
            mblnExternalTransaction = blnExternalTransaction
        End If
    End Sub

    Public Sub Begin(Optional ByVal blnIsAduitTrail As Boolean = False)
        ' The container is called only when the ID is valid, nothing is active yet and the
        ' transaction is not external, so a second Begin is ignored.
        If Not mlngTransactionID = INVALID_TRANSACTION_ID And Not mblnTransactionActive And Not mblnExternalTransaction Then
            mblnTransactionActive = True
            mifcAgtVespucciDC.BeginTransaction(mlngTransactionID, blnIsAduitTrail)
        End If
        ' Raised whether or not the container was called, so listeners also hear about external or
        ' uninitialized transactions.
        RaiseEvent TransactionStarted()
    End Sub

    Public Sub Commit(Optional ByVal ifcXMLDOMNode As Interop.msxml4.IXMLDOMNode = Nothing)
        ' Mirrors Begin's guard, so only a transaction this object started is committed; the
        ' optional XML node goes straight to the container.
        If Not mlngTransactionID = INVALID_TRANSACTION_ID And mblnTransactionActive And Not mblnExternalTransaction Then
            mifcAgtVespucciDC.CommitTransaction(mlngTransactionID, ifcXMLDOMNode)
            ' Cleared only after the container call returns, so Active stays True if
            ' CommitTransaction raises.
            mblnTransactionActive = False
        End If
        RaiseEvent TransactionFinished()
    End Sub

    Public Sub Rollback(Optional ByVal ifcXMLDOMNode As Interop.msxml4.IXMLDOMNode = Nothing)
        If Not mlngTransactionID = INVALID_TRANSACTION_ID And mblnTransactionActive And Not mblnExternalTransaction Then
            mifcAgtVespucciDC.RollbackTransaction(mlngTransactionID, ifcXMLDOMNode)
            mblnTransactionActive = False
        End If
        RaiseEvent TransactionCanceled()
    End Sub

    Public ReadOnly Property Active() As Boolean
        Get
            Active = mblnTransactionActive
        End Get
    End Property

    '********************************************************
    'Private Subs
    '********************************************************

    Private Sub Class_Initialize_Renamed()
        mblnTransactionActive = False
        mblnExternalTransaction = False
        mlngTransactionID = INVALID_TRANSACTION_ID
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Private Sub Class_Terminate_Renamed()
        ' Errors from Rollback are swallowed so teardown does not raise.
        On Error GoTo Exit_Class_Terminate
        Rollback()
        On Error GoTo 0
        Exit Sub

Exit_Class_Terminate:
    End Sub
    Public Sub Dispose() Implements System.IDisposable.Dispose
        ' Dispose reuses the finalizer path to roll back, then suppresses the runtime's own
        ' finalization so rollback is not attempted again.
        Finalize()
        GC.SuppressFinalize(Me)
    End Sub

    Protected Overrides Sub Finalize()
        Class_Terminate_Renamed()
        MyBase.Finalize()
    End Sub
End Class
