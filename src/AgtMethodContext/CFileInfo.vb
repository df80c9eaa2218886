' Keeps a file's name, its assay and a data-container transaction object together. The constructor
' always creates a fresh transaction wrapper. Until that wrapper's Initialize is called its ID is
' -1, so Begin, Commit and Rollback on it only raise events.
Option Explicit On

Imports AgtMethodContext.CDCTransactn

Friend Class CFileInfo

    ' ********************************************************************************
    ' Members
    ' ********************************************************************************
    Private mstrName As String
    Private mclsAssay As Interop.AgtAssayManagement.Assay
    ''' <summary>
    ''' Set by the constructor, and replaceable through the DCTransaction setter, which accepts any
    ''' value including Nothing.
    ''' </summary>
    Private mclsDCTransaction As CDCTransactn


    ' ********************************************************************************
    ' Properties
    ' ********************************************************************************
    Public Property Assay() As Interop.AgtAssayManagement.Assay
        Get
            Assay = mclsAssay
        End Get
        Set(ByVal Value As Interop.AgtAssayManagement.Assay)
            mclsAssay = Value
        End Set
    End Property

    Public Property Name() As String
        Get
            Name = mstrName
        End Get
        Set(ByVal Value As String)
            mstrName = Value
        End Set
    End Property

    Public Property DCTransaction() As CDCTransactn
        Get
            DCTransaction = mclsDCTransaction
        End Get
        Set(ByVal Value As CDCTransactn)
            mclsDCTransaction = Value
        End Set
    End Property


    ' ********************************************************************************
    ' Constructors
    ' ********************************************************************************
    Public Sub New()
        MyBase.New()


        'New CDCTransaction
        mclsDCTransaction = New CDCTransactn
    End Sub


End Class
