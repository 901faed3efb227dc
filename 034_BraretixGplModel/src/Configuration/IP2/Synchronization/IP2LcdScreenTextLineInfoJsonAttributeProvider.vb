Imports Braretix.Gpl.Model.Shapes.Properties
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.Synchronization

    ''' <summary>
    ''' ObjectProperty synchronizers declarations for an IP2LcdLineInfo (static properties only)
    ''' </summary>
    Public Class IP2LcdScreenTextLineInfoJsonAttributeProvider
        Inherits ComponentJsonAttributeProvider

        Public Overrides Function CanProvide(objectType As Type) As Boolean
            Return GetType(IP.LcdScreenTextLineInfo).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' The base attributes are gathered first, so the entries below are added after them.
        ''' </summary>
        Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            'Call base implementation for ObjectsProperties
            MyBase.GetPropertiesAttributes(container, propertyAttributes)

            'Some properties can't use Name for they are obfuscated (attribute declaration collision). 
            'You must modified them manually
            Dim textLineInfo As IP.LcdScreenTextLineInfo = TryCast(container, IP.LcdScreenTextLineInfo)
            ' For any other container only the base attributes apply.
            If textLineInfo IsNot Nothing Then

                ' Name is kept out of the JSON. The other three get fixed JSON names here instead
                ' of names derived from their property names.
                propertyAttributes.AddAttribute(textLineInfo.Name, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(textLineInfo.IsBold, New JsonPropertyNameAttribute("bold"))
                propertyAttributes.AddAttribute(textLineInfo.ColorIndex, New JsonPropertyNameAttribute("color-index"))
                propertyAttributes.AddAttribute(textLineInfo.Text, New JsonPropertyNameAttribute("text"))
            End If
        End Sub

    End Class

End Namespace
