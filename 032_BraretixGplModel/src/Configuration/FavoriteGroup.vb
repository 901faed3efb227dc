' A named group of favorites. The favorites list is created on first access and kept in a
' WithEvents field, so its Inserted and Removed events set or clear each favorite's reference to
' this group. That field is left out of default serialization and is instead written and read
' explicitly under the key "Favorites". Lookups scan the list linearly and compare resources by
' reference.
Imports System.ComponentModel
Imports System.Linq
Imports System.Runtime.Serialization

Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties

Namespace Configuration
    <Serializable()>
    Public Class FavoriteGroup
        Inherits [Shared].Properties.Component


#Region "Constants"
        Public Const DefaultFavoriteGroupName As String = "New Group"

#End Region

#Region "Fields"


#End Region

#Region "Public Properties"
        <NonSerialized> Private WithEvents m_Favorites As FavoriteCollection
        Public ReadOnly Property Favorites As FavoriteCollection
            Get
                ' Lazy creation. Assigning through the WithEvents field also hooks the insert and
                ' remove handlers to the new list.
                If m_Favorites Is Nothing Then
                    m_Favorites = New FavoriteCollection
                End If
                Return m_Favorites
            End Get
        End Property

        ''' <summary>
        ''' Empty names are rejected by ValidateName, the method the CustomValidator attribute
        ''' names.
        ''' </summary>
        <DefaultValue(DefaultFavoriteGroupName) _
      , CustomValidator("ValidateName")>
        Public Overrides ReadOnly Property Name As GenericProperty(Of String)
            Get
                Return MyBase.Name
            End Get
        End Property
#End Region

#Region "Constructors"
        Public Sub New()
            Me.New(DefaultFavoriteGroupName)
        End Sub
        Public Sub New(name As String)
            MyBase.New(name)
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region "Public Methods"
#End Region

#Region "Protected Methods"
        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()
        End Sub

        Protected Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
            MyBase.GetObjectData(info, context)
            ' Stores the field rather than the Favorites getter. A group whose list was never
            ' touched writes Nothing and gets a fresh empty list on first access after loading.
            info.AddValue("Favorites", m_Favorites)
        End Sub

        Protected Overrides Sub SetObjectData(info As SerializationInfo)
            MyBase.SetObjectData(info)
            ' Assigning the WithEvents field re-attaches the handlers to the deserialized list.
            m_Favorites = DirectCast(info.GetValue("Favorites", GetType(FavoriteCollection)), FavoriteCollection)
        End Sub

        ''' <summary>
        ''' Keeps each favorite's group reference in step with membership; removal clears it.
        ''' </summary>
        Private Sub m_Favorites_Inserted(sender As Object, e As PowerListEventArgs(Of Favorite)) Handles m_Favorites.Inserted
            e.Element.SetGroup(Me)
        End Sub

        Private Sub m_Favorites_Removed(sender As Object, e As PowerListEventArgs(Of Favorite)) Handles m_Favorites.Removed
            e.Element.SetGroup(Nothing)
        End Sub
#End Region

#Region "Private Methods"
#End Region


        Public Function GetFavoriteFromResource(resource As AdvancedConfigurableResource) As Favorite
            For Each fav In Favorites
                If fav.Resource.Value Is resource Then Return fav
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Matches with Favorite.Equals rather than by reference, and returns the instance held in
        ''' this group.
        ''' </summary>
        Public Function GetFavoriteFromResource(favorite As Favorite) As Favorite
            For Each fav In Favorites
                If fav.Equals(favorite) Then Return fav
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Collects every favorite for the resource, not just the first. The list is new, so
        ''' changing it doesn't alter the group.
        ''' </summary>
        Public Function GetFavoritesFromResource(resource As AdvancedConfigurableResource) As List(Of Favorite)
            Dim result As New List(Of Favorite)
            result.AddRange(Favorites.Where(Function(f) f.Resource.Value Is resource).ToList)
            Return result
        End Function

        Public Function FavoriteExists(resource As AdvancedConfigurableResource) As Boolean
            Return GetFavoriteFromResource(resource) IsNot Nothing
        End Function


        Public Function FavoriteExists(favorite As Favorite) As Boolean
            Return GetFavoriteFromResource(favorite) IsNot Nothing
        End Function

        Public Sub ReplaceFavorite(oldFavorite As Favorite, newFavorite As Favorite)
            ' Does nothing unless both favorites are set and the old one is in the group. The new
            ' favorite is appended at the end rather than taking the old position.
            If oldFavorite IsNot Nothing AndAlso newFavorite IsNot Nothing AndAlso Me.Favorites.Contains(oldFavorite) Then
                Me.Favorites.Remove(oldFavorite)
                Me.Favorites.Add(newFavorite)
            End If
        End Sub

        Private Function ValidateName(prop As ObjectProperty, value As Object) As Object
            If String.IsNullOrEmpty(CStr(value)) Then Throw New ArgumentException("Favorite group name can't be empty.")
            Return value
        End Function
    End Class

End Namespace
