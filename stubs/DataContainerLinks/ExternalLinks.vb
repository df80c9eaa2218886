' Stand-in for the data container's external links (Interop.AgtDataContainer): the files linked to a chip set,
' such as the PDF written after a workflow signature. Each link is an ExternalLink element below the chip
' set's ExternalLinks element; its properties take the index and the transaction id, as the callers pass
' them, and every change goes through the container's logged setters.
Namespace Interop.AgtDataContainer

    Public Enum LinkType_Constants
        enumLinkType_Constants_PDF = 0
    End Enum

    Public Enum Status_Constants
        enumStatus_Constants_Valid = 0
    End Enum

    Public Interface IExternalLink
        WriteOnly Property Path(Optional ByVal index As Object = Nothing, Optional ByVal transactionId As Integer = 0) As String
        WriteOnly Property LinkType(Optional ByVal index As Object = Nothing, Optional ByVal transactionId As Integer = 0) As LinkType_Constants
        WriteOnly Property Status(Optional ByVal index As Object = Nothing, Optional ByVal transactionId As Integer = 0) As Status_Constants
    End Interface

    Public Interface IExternalLinks
        Function Add(ByVal name As String, Optional ByVal path As Object = Nothing, Optional ByVal linkType As Object = Nothing, Optional ByVal transactionId As Integer = 0) As IExternalLink
    End Interface

    ''' <summary>The links below an element; setAttribute and insert are the container's logged changes.</summary>
    Public Class ExternalLinks
        Implements IExternalLinks

        Private ReadOnly m_element As XmlElement
        Private ReadOnly m_setAttribute As Action(Of XmlElement, String, String)
        Private ReadOnly m_insert As Action(Of XmlElement, XmlElement)

        Public Sub New(ByVal element As XmlElement, ByVal setAttribute As Action(Of XmlElement, String, String), ByVal insert As Action(Of XmlElement, XmlElement))
            m_element = element
            m_setAttribute = setAttribute
            m_insert = insert
        End Sub

        Public Function Add(ByVal name As String, Optional ByVal path As Object = Nothing, Optional ByVal linkType As Object = Nothing, Optional ByVal transactionId As Integer = 0) As IExternalLink Implements IExternalLinks.Add
            Dim link As XmlElement = m_element.OwnerDocument.CreateElement("ExternalLink")
            link.SetAttribute("Key", CStr(m_element.ChildNodes.Count + 1))
            m_insert(m_element, link)
            m_setAttribute(link, "Name", name)
            Return New ExternalLink(link, m_setAttribute)
        End Function
    End Class

    Public Class ExternalLink
        Implements IExternalLink

        Private ReadOnly m_element As XmlElement
        Private ReadOnly m_setAttribute As Action(Of XmlElement, String, String)

        Public Sub New(ByVal element As XmlElement, ByVal setAttribute As Action(Of XmlElement, String, String))
            m_element = element
            m_setAttribute = setAttribute
        End Sub

        Public WriteOnly Property Path(Optional ByVal index As Object = Nothing, Optional ByVal transactionId As Integer = 0) As String Implements IExternalLink.Path
            Set(ByVal value As String)
                m_setAttribute(m_element, "Path", value)
            End Set
        End Property

        Public WriteOnly Property LinkType(Optional ByVal index As Object = Nothing, Optional ByVal transactionId As Integer = 0) As LinkType_Constants Implements IExternalLink.LinkType
            Set(ByVal value As LinkType_Constants)
                m_setAttribute(m_element, "LinkType", value.ToString())
            End Set
        End Property

        Public WriteOnly Property Status(Optional ByVal index As Object = Nothing, Optional ByVal transactionId As Integer = 0) As Status_Constants Implements IExternalLink.Status
            Set(ByVal value As Status_Constants)
                m_setAttribute(m_element, "Status", value.ToString())
            End Set
        End Property
    End Class

End Namespace
