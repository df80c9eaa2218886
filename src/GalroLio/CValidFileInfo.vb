' Holds the state of one open verification file: its diagnostic data container, file name and ID,
' the current test ID, and flags for running, new validation, whether a run has happened, and
' unsaved changes. Each property simply gets or sets its own field without checks, so callers must
' keep the flags consistent. The control's event handlers read them; for example, when an
' instrument goes offline they pick the open file whose IsNewValidation is set and then branch on
' IsRunning and AtleastRanOnce.
Option Strict Off
Option Explicit On
Friend Class CValidFileInfo

#Region "Private variables"
    ''' <summary>
    ''' Its TestSet supplies the instrument identity and hardware test chips that are cleared on
    ''' disconnect, and the tests checked before a verification run may start.
    ''' </summary>
    Private m_clsAgtVespucciDiagDC As Interop.AgtDiagDCCont.AgtVespucciDiagDC
    Private m_strFileName As String
    Private m_blnIsNewValidation As Boolean
    Private m_blnIsRunning As Boolean
    Private m_lngFileID As Integer
    Private m_blnAtleastRanOnce As Boolean
    Private testId As Integer
    Private m_blnIsDirty As Boolean
#End Region 'Private variables

    Public Property DiagDC() As Interop.AgtDiagDCCont.AgtVespucciDiagDC

        Get
            DiagDC = m_clsAgtVespucciDiagDC
        End Get
        Set(ByVal value As Interop.AgtDiagDCCont.AgtVespucciDiagDC)
            m_clsAgtVespucciDiagDC = value
        End Set
    End Property
    Public Property FileName() As String
        Get
            FileName = m_strFileName
        End Get
        Set(ByVal value As String)
            m_strFileName = value
        End Set
    End Property
    Public Property FileID() As Integer
        Get
            FileID = m_lngFileID
        End Get
        Set(ByVal value As Integer)
            m_lngFileID = value
        End Set
    End Property
    Public Property IsRunning() As Boolean
        Get
            IsRunning = m_blnIsRunning
        End Get
        Set(ByVal value As Boolean)
            m_blnIsRunning = value
        End Set
    End Property
    Public Property IsNewValidation() As Boolean
        Get
            IsNewValidation = m_blnIsNewValidation
        End Get
        Set(ByVal value As Boolean)
            m_blnIsNewValidation = value
        End Set
    End Property

    Public Property AtleastRanOnce() As Boolean
        Get
            AtleastRanOnce = m_blnAtleastRanOnce
        End Get
        Set(ByVal value As Boolean)
            m_blnAtleastRanOnce = value
        End Set
    End Property

    Public Property CurrentTestID() As Integer
        Get
            CurrentTestID = testId
        End Get
        Set(ByVal value As Integer)
            testId = value
        End Set
    End Property
    Public Property IsDirty() As Boolean
        Get
            Return m_blnIsDirty
        End Get
        Set(ByVal value As Boolean)
            m_blnIsDirty = value
        End Set
    End Property
End Class
