Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.Synchronization.SmartSense
    ''' <summary>
    ''' The attribute provider for the json serialization
    ''' </summary>
    Public MustInherit Class IP2SmartSenseComponentEntityJsonAttributeProvider
        Inherits ComponentJsonAttributeProvider

#Region "Implementation of IDynamicAttributeProvider"
        ''' <summary>
        ''' Get if the requested property type can be serialized
        ''' </summary>
        ''' <param name="objectType">The type of object requested</param>
        Public Overrides Function CanProvide(objectType As Type) As Boolean
            ' This covers every subclass of SmartSenseComponentEntity. The class is MustInherit,
            ' so the attributes come through derived providers.
            Return GetType(SmartSenseComponentEntity).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' Retrieve the attributes for the specified object
        ''' </summary>
        ''' <remarks>Override to be able to specify custom property attributes according to context</remarks>
        Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            ' The component attributes are gathered first.
            MyBase.GetPropertiesAttributes(container, propertyAttributes)

            Dim typedObject = TryCast(container, SmartSenseComponentEntity)
            If typedObject IsNot Nothing Then
                ' Name is written as "name" for every SmartSense component entity.
                propertyAttributes.AddAttribute(typedObject.Name, New JsonPropertyNameAttribute("name"))                
            End If

        End Sub
#End Region

    End Class

End Namespace
