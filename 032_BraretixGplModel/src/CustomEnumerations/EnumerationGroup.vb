' Represents a named, nestable group of enumerations that can be built empty, parsed from an XML
' element, or deep-cloned, with each nested group built through this same class. Lookups search
' the group's own enumerations first and then hand off to the child group collection, which calls
' back into each child group's lookups. The manager is shared state pushed downward: SetManager
' writes it into this group and recursively into every child, and the Inserted handlers copy the
' current manager onto each item as it is added.
Imports System.Xml

Imports Braretix.Shared.Collections
Imports Braretix.Shared.Xml

Namespace CustomEnumerations

    Public Class EnumerationGroup

        Implements ICloneable

        Implements IEnumerationContainer

#Region " FIELDS "

        Private m_Name As String

#End Region

#Region " PROPERTIES "

        Public Property Name As String
            Get
                Return Me.m_Name
            End Get
            Set(ByVal value As String)
                Me.m_Name = value
            End Set
        End Property

        Public ReadOnly Property Enumerations As EnumerationCollection Implements IEnumerationContainer.Enumerations
            Get
                Return Me.m_Enumerations
            End Get
        End Property
        ''' <summary>
        ''' Declared WithEvents so the Inserted handlers at the end of the class can give each newly
        ''' added enumeration this group's current manager.
        ''' </summary>
        Private WithEvents m_Enumerations As EnumerationCollection

        Public ReadOnly Property Groups As EnumerationGroupCollection Implements IEnumerationContainer.Groups
            Get
                Return Me.m_Groups
            End Get
        End Property
        Private WithEvents m_Groups As EnumerationGroupCollection

        ''' <summary>
        ''' Stays Nothing until SetManager runs, because none of the constructors assign it; a
        ''' freshly built or cloned group and its contents start without a manager.
        ''' </summary>
        Private m_Manager As IEnumerationManager
        Public ReadOnly Property Manager As IEnumerationManager
            Get
                Return Me.m_Manager
            End Get
        End Property

#End Region

#Region " CONSTRUCTORS "

        Public Sub New()
            Me.New(String.Empty)
        End Sub

        Public Sub New(ByVal name As String)
            MyBase.New()

            Me.m_Enumerations = New EnumerationCollection()
            Me.m_Groups = New EnumerationGroupCollection()
            Me.m_Name = name
        End Sub

        ''' <summary>
        ''' Reads the "name" attribute (empty when absent), then only the direct child Enumeration
        ''' and Group elements, since the relative paths select children; nested groups recurse
        ''' through this same constructor. Items are added while m_Manager is still Nothing, so an
        ''' owner must call SetManager afterwards.
        ''' </summary>
        Public Sub New(ByVal node As XmlNode)
            MyBase.New()

            Me.m_Enumerations = New EnumerationCollection()
            Me.m_Groups = New EnumerationGroupCollection()

            Me.m_Name = XmlTools.GetAttributeValue("name", node, String.Empty)

            For Each enumerationNode As XmlNode In node.SelectNodes("Enumeration")
                Me.m_Enumerations.Add(New Enumeration(enumerationNode))
            Next

            For Each groupNode As XmlNode In node.SelectNodes("Group")
                Me.m_Groups.Add(New EnumerationGroup(groupNode))
            Next

        End Sub

#End Region

#Region " ICLONEABLE "

        ''' <summary>
        ''' Deep copy: the name is reused, each enumeration is cloned, and child groups are cloned
        ''' recursively. The manager is not copied, so the copy needs its own SetManager call.
        ''' </summary>
        Public Function Clone() As EnumerationGroup
            Dim other As New EnumerationGroup(Me.Name())

            For Each enumeration As Enumeration In Me.Enumerations
                other.Enumerations.Add(enumeration.Clone())
            Next

            For Each childGroup As EnumerationGroup In Me.Groups
                other.Groups.Add(childGroup.Clone())
            Next

            Return other
        End Function

        Private Function Clone_ICloneable() As Object Implements ICloneable.Clone
            Return Me.Clone()
        End Function

#End Region

#Region " FUNCTIONS "

        ''' <summary>
        ''' Depth-first search that returns the first match: a direct enumeration with the key wins
        ''' over one in any child group, and earlier child groups win over later ones. It returns
        ''' Nothing when nothing matches.
        ''' </summary>
        Public Function GetEnumerationFromKey(ByVal key As String) As Enumeration

            Dim enumeration As Enumeration = Me.m_Enumerations(key)
            If enumeration IsNot Nothing Then Return enumeration

            Return Me.m_Groups.GetEnumerationFromKey(key)

        End Function

        Public Function GetEnumerationFromName(ByVal name As String) As Enumeration

            Dim enumeration As Enumeration = Me.m_Enumerations.GetEnumerationFromName(name)
            If enumeration IsNot Nothing Then Return enumeration

            Return Me.m_Groups.GetEnumerationFromName(name)

        End Function

        Public Function GetEnumerationFromMembers(ByVal members As List(Of EnumMemberLookupInfo), ByVal exactMembers As Boolean) As Enumeration

            Dim enumeration As Enumeration = Me.m_Enumerations.GetEnumerationFromMembers(members, exactMembers)
            If enumeration IsNot Nothing Then Return enumeration

            Return Me.m_Groups.GetEnumerationFromMembers(members, exactMembers)

        End Function

#End Region

#Region " OTHER METHODS "

        ''' <summary>
        ''' Sets this group's manager first and then walks the whole subtree, so that items added
        ''' earlier, while the manager was Nothing, get the new one.
        ''' </summary>
        Friend Sub SetManager(ByVal manager As IEnumerationManager)

            Me.m_Manager = manager

            For Each enumerationGroup As EnumerationGroup In Me.m_Groups
                enumerationGroup.SetManager(manager)
            Next

            For Each enumeration As Enumeration In Me.m_Enumerations
                enumeration.SetManager(manager)
            Next

        End Sub

#End Region

#Region " Event Handlers "

        ''' <summary>
        ''' Copies whatever manager the group holds at insertion time, which may still be Nothing;
        ''' SetManager later overwrites it.
        ''' </summary>
        Private Sub OnEnumerationAdded(ByVal sender As Object, ByVal e As PowerListEventArgs(Of Enumeration)) Handles m_Enumerations.Inserted

            e.Element.SetManager(Me.m_Manager)

        End Sub

        Private Sub OnEnumerationGroupAdded(ByVal sender As Object, ByVal e As PowerListEventArgs(Of EnumerationGroup)) Handles m_Groups.Inserted

            e.Element.SetManager(Me.m_Manager)

        End Sub

#End Region

    End Class

End Namespace
