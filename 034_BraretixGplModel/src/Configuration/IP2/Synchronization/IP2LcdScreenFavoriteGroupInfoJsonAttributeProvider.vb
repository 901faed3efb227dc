' Adds JSON attributes for LCD screen favorite groups on top of the component attributes from the
' base provider, and applies only to LcdScreenFavoriteGroupInfo and types derived from it.
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.Synchronization

    Public Class IP2LcdScreenFavoriteGroupInfoJsonAttributeProvider
        Inherits ComponentJsonAttributeProvider

#Region "Methods"
        Public Overrides Function CanProvide(objectType As Type) As Boolean
            Return GetType(LcdScreenFavoriteGroupInfo).IsAssignableFrom(objectType)
        End Function

        Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            ' The base attributes go in first, so the entries below are added after them for the
            ' same properties.
            MyBase.GetPropertiesAttributes(container, propertyAttributes)
            ' Any other container gets only the base attributes, because TryCast yields Nothing
            ' instead of throwing.
            Dim favoriteGroup = TryCast(container, LcdScreenFavoriteGroupInfo)
            If favoriteGroup IsNot Nothing Then
                ' The group name is never written. The two access lists are renamed "read" and
                ' "read-write".
                propertyAttributes.AddAttribute(favoriteGroup.Name, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(favoriteGroup.ReadOnlyAccess, New JsonPropertyNameAttribute("read"))
                propertyAttributes.AddAttribute(favoriteGroup.ReadWriteAccess, New JsonPropertyNameAttribute("read-write"))
            End If
        End Sub
#End Region

    End Class

End Namespace
