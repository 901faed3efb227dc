' Reads one extension entry out of an XML node and exposes its values through read-only
' properties. The constructor sets every field once, and nothing afterward changes them. Each
' value is looked up by child element name through the shared XML helper, which falls back to a
' default when the element is absent.
Imports System.Xml

Namespace Services
    ''' <summary>
    ''' Immutable snapshot of one extension entry parsed from XML. Missing elements default to Index
    ''' 0, ModelNumber 0 and empty strings.
    ''' </summary>
    Public Class DeviceExtensionInfo
        Private m_Index As Integer
        ''' <summary>
        ''' Can hold Nothing, so callers must check Version before comparing or reading its parts.
        ''' </summary>
        Private m_Version As Version
        Private m_ModelType As String
        Private m_UniqueId As String
        Private m_ModelNumber As Integer
        Private m_ProductRevision As String

        ''' <summary>
        ''' A missing Index element also yields 0, so an Index of 0 cannot be told apart from an
        ''' absent element.
        ''' </summary>
        Public ReadOnly Property Index As Integer
            Get
                Return m_Index
            End Get
        End Property

        Public ReadOnly Property Version As Version
            Get
                Return m_Version
            End Get
        End Property

        Public ReadOnly Property ModelType As String
            Get
                Return m_ModelType
            End Get
        End Property

        Public ReadOnly Property UniqueId As String
            Get
                Return m_UniqueId
            End Get
        End Property

        Public ReadOnly Property ModelNumber As Integer
            Get
                Return m_ModelNumber
            End Get
        End Property

        Public ReadOnly Property ProductRevision As String
            Get
                Return m_ProductRevision
            End Get
        End Property

        ''' <summary>
        ''' This is the only place the fields are assigned.
        ''' </summary>
        Public Sub New(ByVal node As XmlNode)
            Me.m_Index = Braretix.Shared.Xml.XmlTools.GetElementValue("Index", node, 0)
            Me.m_ModelType = Braretix.Shared.Xml.XmlTools.GetElementValue("ModelType", node, String.Empty)
            Me.m_UniqueId = Braretix.Shared.Xml.XmlTools.GetElementValue("UniqueId", node, String.Empty)
            Me.m_ModelNumber = Braretix.Shared.Xml.XmlTools.GetElementValue("ModelNumber", node, "0")
            Me.m_ProductRevision = Braretix.Shared.Xml.XmlTools.GetElementValue("ProductRevision", node, String.Empty)
            ' Version is Nothing when the element is missing or does not parse, e.g. "2" alone,
            ' since Version needs at least major.minor.
            If Version.TryParse(Braretix.Shared.Xml.XmlTools.GetElementValue("Version", node, Nothing), Me.m_Version) = False Then Me.m_Version = Nothing
        End Sub
    End Class
End Namespace
