Option Strict On
Option Explicit On
Option Infer Off

Imports System.Runtime.InteropServices
Imports Interop

''' <summary>
''' This class defines a wrapper around the interface with DC for transaction services.  
''' It is used as a type for the transaction object associated with a DataFile node.
''' The transaction object is used by the data container to determine the appropriate 
''' undo/redo state and save the redo buffer when a file is closed.
''' </summary>
''' <remarks></remarks>
Friend Class Transaction

#Region "Members"

    ''' <summary>
    ''' Set by Begin. Commit and Rollback call into it, so Begin must run first whenever the id
    ''' is valid.
    ''' </summary>
    Private dataContainer As AgtDataContainer.IAgtVespucciDC
    Private isActive As Boolean
    Private transactionID As Integer                        ' DC transaction id
    Private Const INVALID_TRANSACTION_ID As Integer = -1     ' transaction id not associated with a DC transaction

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Start a DC transaction.
    ''' </summary>
    ''' <param name="dc"></param>
    ''' <param name="id"></param>
    ''' <remarks></remarks>
    Friend Sub Begin(ByRef dc As AgtDataContainer.IAgtVespucciDC, ByVal id As Integer, ByVal isAuditTrail As Boolean)

        Try
            dataContainer = dc
            transactionID = id

            ' And evaluates both sides, so dc is queried even for the invalid id and must not
            ' be Nothing. An id that is already started is not begun again, yet this wrapper
            ' still becomes active and will commit or roll it back.
            If (transactionID <> INVALID_TRANSACTION_ID) And Not dataContainer.TransactionStarted(transactionID) Then
                dataContainer.BeginTransaction(transactionID, isAuditTrail)
            End If

            ' Set only after BeginTransaction returns, so a failed begin leaves the wrapper
            ' inactive.
            isActive = True

        Catch ex As Exception
            ApplicationConstants.Codesite.TraceError(ex.ToString)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Commit a DC transaction.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub Commit(ByVal ifcXMLDOMNode As msxml4.IXMLDOMNode)

        ' A transaction ends at most once. isActive drops to False here, so later Commit or
        ' Rollback calls do nothing.
        If (transactionID <> INVALID_TRANSACTION_ID) And isActive Then
            dataContainer.CommitTransaction(transactionID, ifcXMLDOMNode)
            isActive = False
        End If
    End Sub

    ''' <summary>
    ''' Rollback a DC transaction.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub Rollback(Optional ByVal ifcXMLDOMNode As msxml4.IXMLDOMNode = Nothing)
        If (transactionID <> INVALID_TRANSACTION_ID) And isActive Then
            dataContainer.RollbackTransaction(transactionID, ifcXMLDOMNode)
            isActive = False
        End If
    End Sub

    ''' <summary>
    ''' Starts with the invalid id, so Commit or Rollback before Begin does nothing.
    ''' </summary>
    Friend Sub New()
        transactionID = INVALID_TRANSACTION_ID
    End Sub

#End Region

End Class
