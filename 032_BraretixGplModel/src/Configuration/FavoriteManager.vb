Imports System.Collections.Generic
Imports System.IO
Imports System.Text
Imports System.Xml

Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Shared.Serialization

Namespace Configuration
''' <summary>
''' Contains utility methods to manage favorite resource objects contained in a project.
''' </summary>
<Serializable()> Public Class FavoriteManager
    Inherits SerializableObject

#Region "Private members"
    ''' <summary>
    ''' Groups is written by hand in GetObjectData. UnsupportedGroups is not written, so it starts
    ''' empty after deserialization.
    ''' </summary>
    <NonSerialized()> Private m_Groups As FavoriteGroupCollection
    <NonSerialized()> Private m_UnsupportedGroups As FavoriteGroupCollection
#End Region

#Region "Properties"
    ''' <summary>
    ''' Gets the collection of favorite groups that the project contains.
    ''' </summary>
    Public ReadOnly Property Groups() As FavoriteGroupCollection
        Get
            ' Created on first use, because the field can be Nothing after construction or after
            ' loading a Nothing value.
            If m_Groups Is Nothing Then
                m_Groups = New FavoriteGroupCollection()
            End If
            Return m_Groups
        End Get
    End Property
    ''' <summary>
    ''' Gets the collection of unsupported favorite groups, resulting from favorites that were cleared, but not removed, after a device tranfer between two platforms.
    ''' </summary>
    Public ReadOnly Property UnsupportedGroups() As FavoriteGroupCollection
        Get
            If m_UnsupportedGroups Is Nothing Then
                m_UnsupportedGroups = New FavoriteGroupCollection()
            End If
            Return m_UnsupportedGroups
        End Get
    End Property
#End Region

#Region "Constructors"
    Public Sub New()
        MyBase.New()
    End Sub
    Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub
#End Region

#Region "Overriden methods"
    Protected Overrides Sub GetObjectData(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
        MyBase.GetObjectData(info, context)
        ' The field is written, not the property, so an unused collection is stored as Nothing.
        info.AddValue("Groups", m_Groups)
    End Sub
    Protected Overrides Sub SetObjectData(info As System.Runtime.Serialization.SerializationInfo)
        MyBase.SetObjectData(info)
        m_Groups = CType(info.GetValue("Groups", GetType(FavoriteGroupCollection)), FavoriteGroupCollection)
    End Sub
#End Region

#Region "Public methods"
    ''' <summary>
    ''' Gets a list of all favorites that are referencing the passed resource, from the specified groups collection.
    ''' </summary>
    Public Function GetAllTheFavoritesFromResource(resource As AdvancedConfigurableResource) As List(Of Favorite)
        ' Searches the project's supported groups.
        Return GetAllTheFavoritesFromResource(resource, Groups)
    End Function
    ''' <summary>
    ''' Gets a list of all favorites that are referencing the passed resource, from the specified groups collection.
    ''' </summary>
    Public Function GetAllTheFavoritesFromResource(resource As AdvancedConfigurableResource, groups As FavoriteGroupCollection) As List(Of Favorite)
        Dim result As New List(Of Favorite)()
        For Each group As FavoriteGroup In groups
            ' Returns a new list, so callers may remove favorites from their groups while
            ' iterating it.
            result.AddRange(group.GetFavoritesFromResource(resource))
        Next
        Return result
    End Function
    ''' <summary>
    ''' Moves the favorites, attached to the passed resource, to the passed group.
    ''' </summary>
    Public Sub MoveAllTheFavorites(resource As ResourceUsageInfo, fromGroups As FavoriteGroupCollection, toGroups As FavoriteGroupCollection)
        ' Moving within the same collection would change nothing.
        If fromGroups Is toGroups Then
            Return
        End If
        If Not TypeOf resource Is AdvancedConfigurableResource Then
            Return
        End If
        For Each fav As Favorite In GetAllTheFavoritesFromResource(DirectCast(resource, AdvancedConfigurableResource), fromGroups)
            Dim fromFavoriteGroup As FavoriteGroup = fav.Group
            ' The target group is matched by name and created when missing. For example, a
            ' favorite in "Lights" moves to the target collection's "Lights".
            Dim toFavoriteGroup As FavoriteGroup = toGroups(fav.Group.Name.Value)
            If toFavoriteGroup Is Nothing Then
                toFavoriteGroup = New FavoriteGroup(fav.Group.Name.Value)
                toGroups.Add(toFavoriteGroup)
            End If
            ' Removed from the source first. If the target already has the favorite, it is only
            ' dropped from the source, which avoids a duplicate.
            fromFavoriteGroup.Favorites.Remove(fav)
            If toFavoriteGroup.FavoriteExists(fav) = False Then
                Try
                    toFavoriteGroup.Favorites.Add(fav)
                Catch ex As Exception
                    fromFavoriteGroup.Favorites.Add(fav)
                End Try
            End If
        Next
    End Sub
    ''' <summary>
    ''' Deletes all references to the passed resource in the list of resource favorites.
    ''' </summary>
    Public Sub RemoveAllTheFavorites(resource As ResourceUsageInfo)
        RemoveAllTheFavorites(resource, Groups)
    End Sub
    ''' <summary>
    ''' Deletes all references to the passed resource in the list of resource favorites.
    ''' </summary>
    Public Sub RemoveAllTheFavorites(resource As ResourceUsageInfo, groups As FavoriteGroupCollection)
        If Not TypeOf resource Is AdvancedConfigurableResource Then
            Return
        End If
        For Each fav As Favorite In GetAllTheFavoritesFromResource(DirectCast(resource, AdvancedConfigurableResource), groups)
            ' Each favorite is removed from its own group, so Group must have been set.
            fav.Group.Favorites.Remove(fav)
        Next
    End Sub
    ''' <summary>
    ''' Verifies that the passed resource is contained inside at least one favorite.
    ''' </summary>
    Public Function FavoriteExists(resource As AdvancedConfigurableResource) As Boolean
        Return FavoriteExists(resource, Groups)
    End Function
    ''' <summary>
    ''' Verifies that the passed resource is contained inside at least one favorite.
    ''' </summary>
    Public Function FavoriteExists(resource As AdvancedConfigurableResource, groups As FavoriteGroupCollection) As Boolean
        Return GetAllTheFavoritesFromResource(resource, groups).Count > 0
    End Function
    ''' <summary>
    ''' Clears all the favorite groups and the unsupported groups.
    ''' </summary>
    Public Sub Clear()
        ' Clears both the supported and the unsupported groups.
        Clear(Groups)
        Clear(UnsupportedGroups)
    End Sub
    ''' <summary>
    ''' Clears the passed favorite group collection.
    ''' </summary>
    Public Sub Clear(groups As FavoriteGroupCollection)
        groups.Clear()
    End Sub
    ''' <summary>
    ''' Generates an XML string containing all the favorites of the project.
    ''' </summary>
    Public Function ToXml() As String
        Dim sb As New StringBuilder()
        Dim xmlSettings As New XmlWriterSettings()
        xmlSettings.Indent = True
        xmlSettings.Encoding = New UTF8Encoding()
        Using writer As XmlWriter = XmlWriter.Create(sb, xmlSettings)
            writer.WriteStartDocument()
            writer.WriteStartElement("Root")
            ' The output is Root, then one Group per group with its name, then its Favorite
            ' elements. A group may be written empty.
            For Each group As FavoriteGroup In Groups
                writer.WriteStartElement("Group")
                writer.WriteAttributeString("name", group.Name.Value)
                For Each fav As Favorite In group.Favorites
                    fav.WriteToXml(writer)
                Next
                writer.WriteEndElement()
            Next
            writer.WriteEndElement()
            writer.WriteEndDocument()
            ' Flushed before reading the builder, so all written output is included.
            writer.Flush()
            Return sb.ToString()
        End Using
    End Function
#End Region

End Class
End Namespace
