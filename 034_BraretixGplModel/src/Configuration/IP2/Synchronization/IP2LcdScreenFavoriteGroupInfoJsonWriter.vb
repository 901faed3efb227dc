' Writes an LCD screen favorite group info as JSON and adds a "favorites" array of URIs to what
' the base component writer produces. The array is built by finding the nearest
' IP2LcdScreenResource owner of the info and looking up the favorite group with the info's name in
' that owner's resource manager. It then collects the absolute URI of each configured favorite
' resource that supplies one.
Imports System.Linq
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared.Extensions
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization

    ''' <summary>
    ''' Lcd screen favorite group info json writer for gfx synchronization. It uses a synchronizer JSON attribute provider.
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2LcdScreenFavoriteGroupInfoJsonAttributeProvider))>
    Public Class IP2LcdScreenFavoriteGroupInfoJsonWriter
        Inherits ComponentJsonWriter

#Region "Properties"
        ''' <summary>
        ''' Lcd screen favorite group info to write
        ''' </summary>
        Public Shadows Property ObjectToWrite As IP.LcdScreenFavoriteGroupInfo
            Get
                Return DirectCast(MyBase.ObjectToWrite, IP.LcdScreenFavoriteGroupInfo)
            End Get
            Set(value As IP.LcdScreenFavoriteGroupInfo)
                MyBase.ObjectToWrite = value
            End Set
        End Property
#End Region

        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(IP.LcdScreenFavoriteGroupInfo).IsAssignableFrom(objectType)
        End Function

        Protected Overrides Sub WriteVirtualPropertiesToJObject(rootNode As JContainer)
            ' Base virtual properties go onto the root node first, and the favorites are then
            ' added to that same node.
            MyBase.WriteVirtualPropertiesToJObject(rootNode)

            'Add favorites
            WriteFavoritesToJObject(rootNode)
        End Sub

#Region "Read write favorites"

        ''' <summary>
        ''' Add favorites
        ''' </summary>
        ''' <param name="node">Root node</param>
        Private Sub WriteFavoritesToJObject(node As JToken)
            ' If no LCD screen resource owns this info, there is no resource manager to look the
            ' group up in, so no favorites are written.
            Dim owner As IP2LcdScreenResource = ObjectToWrite.NearestOwner(Of IP2LcdScreenResource)()
            If owner IsNot Nothing Then
                ' The group is matched by the info's Name value, and a Nothing result skips
                ' writing entirely.
                Dim favoritesGroup As FavoriteGroup = owner.ResourceManager.Favorites.Groups(ObjectToWrite.Name.Value)
                If favoritesGroup IsNot Nothing Then

                    Dim favoritesArray As JArray = New JArray()

                    For Each favoriteInfo As Favorite In favoritesGroup.Favorites
                        ' Unconfigured favorite resources are skipped, even if they could supply a
                        ' URI.
                        If favoriteInfo.Resource.Value.IsConfigured Then

                            ' A resource that is not an IIP2FavoriteUriProvider gives Nothing
                            ' here, so the null-conditional call yields Nothing and the empty
                            ' check below drops it.
                            Dim favoriteResourceUriProvider = TryCast(favoriteInfo.Resource.Value, IIP2FavoriteUriProvider)

                            Dim favoriteUri As String = favoriteResourceUriProvider?.GetFavoriteAbsoluteUri()

                            ' Example: given three favorites where one is unconfigured and one
                            ' lacks a provider, the array holds one URI.
                            If Not String.IsNullOrEmpty(favoriteUri) Then
                                favoritesArray.Add(New JValue(favoriteUri))
                            End If
                        End If
                    Next

                    ' An empty array is never attached, so a group with no usable URIs leaves the
                    ' JSON without a "favorites" property.
                    If favoritesArray.Count > 0 Then
                        Dim favoritesArrayProperty As JProperty = JsonTools.CreatePropertyFromPath(node, "favorites")
                        favoritesArrayProperty.Value = favoritesArray
                    End If
                End If
            End If
        End Sub

#End Region

    End Class

End Namespace
