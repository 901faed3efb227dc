' Fills a network object collection from XML. It selects child nodes of a parent node with a query
' and, for each match, creates an instance of a configured type, adds it to the collection and
' lets it initialize itself from its node. The parent node, query and child type can be set
' through the constructor or changed later through properties before LoadCollection runs.
Imports System.Xml

Namespace Lon
    Public Class LonXmlEntityCollectionLoader
        Implements INetworkObjectCollectionLoader

        Private m_ParentXmlNode As XmlNode
        Private m_ChildrenQuery As String
        Private m_ChildType As Type
        Private m_Enabled As Boolean

        Public Property ParentXmlNode() As XmlNode
            Get
                Return m_ParentXmlNode
            End Get
            Set(ByVal value As XmlNode)
                m_ParentXmlNode = value
            End Set
        End Property

        Public Property ChildrenQuery() As String
            Get
                Return m_ChildrenQuery
            End Get
            Set(ByVal value As String)
                m_ChildrenQuery = value
            End Set
        End Property

        Public Property ChildType() As Type
            Get
                Return m_ChildType
            End Get
            Set(ByVal value As Type)
                m_ChildType = value
            End Set
        End Property

        Public Property Enabled() As Boolean Implements INetworkObjectCollectionLoader.Enabled
            Get
                Return m_Enabled
            End Get
            Set(ByVal value As Boolean)
                m_Enabled = value
            End Set
        End Property

        Public Event Loading(ByVal sender As Object, ByVal e As EventArgs)

        ''' <summary>
        ''' New loaders start enabled; LoadCollection itself does not consult Enabled.
        ''' </summary>
        Public Sub New(ByVal parentXmlNode As XmlNode, ByVal childrenQuery As String, ByVal childType As Type)
            m_Enabled = True
            m_ParentXmlNode = parentXmlNode
            m_ChildrenQuery = childrenQuery
            m_ChildType = childType
        End Sub

        ''' <summary>
        ''' Raises Loading, then evaluates ChildrenQuery against the parent node and creates one
        ''' entity per matching node, in document order.
        ''' </summary>
        Public Sub LoadCollection(Of T As INetworkObject)(ByVal entityCollection As GenericNetworkObjectCollection(Of T)) Implements INetworkObjectCollectionLoader.LoadCollection
            Dim childNodes As XmlNodeList
            Dim entity As T
            Dim childNode As XmlNode
            RaiseEvent Loading(Me, EventArgs.Empty)
            ' Loading is raised before this check, so handlers still run when the parent node is
            ' missing and the call then throws.
            If m_ParentXmlNode Is Nothing Then Throw New InvalidOperationException("The LnsObject cannot be null.")
            childNodes = m_ParentXmlNode.SelectNodes(m_ChildrenQuery)
            For Each childNode In childNodes
                ' ChildType must have a constructor taking the collection's owner, must be
                ' assignable to T and must implement IXmlTemplateLoadable; otherwise the creation
                ' or one of the casts throws.
                entity = CType(Activator.CreateInstance(m_ChildType, New Object() {entityCollection.Owner}), T)
                ' The entity is added before it is initialized from its node, so it is already in
                ' the collection while InitializeFromDeviceTemplate runs.
                entityCollection.FastAdd(entity)
                CType(entity, IXmlTemplateLoadable).InitializeFromDeviceTemplate(childNode)
            Next
        End Sub

    End Class
End Namespace
