Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.Synchronization.SmartSense
    ''' <summary>
    ''' The attribute provider for the json serialization
    ''' </summary>
    Public Class IP2SmartSenseNumericValueJsonAttributeProvider
        Inherits IP2SmartSenseValueJsonAttributeProvider

#Region "Implementation of IDynamicAttributeProvider"

        ''' <summary>
        ''' Get if the requested property type can be serialized
        ''' </summary>
        ''' <param name="objectType">The type of object requested</param>
        Public Overrides Function CanProvide(objectType As Type) As Boolean
            ' This narrows the inherited value provider to numeric values only.
            Return GetType(SmartSenseNumericValue).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' Retrieve the attributes for the specified object
        ''' </summary>
        ''' <remarks>Override to be able to specify custom property attributes according to context</remarks>
        Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            ' The shared value attributes come first, and the numeric names are added after them.
            MyBase.GetPropertiesAttributes(container, propertyAttributes)

            Dim typedObject = TryCast(container, SmartSenseNumericValue)
            If typedObject IsNot Nothing Then
                propertyAttributes.AddAttribute(typedObject.DefaultValue, New JsonPropertyNameAttribute("default-value"))
                ' Maximum maps to "high-limit" and Minimum to "low-limit". Swapping these names
                ' would swap the limits on the controller.
                propertyAttributes.AddAttribute(typedObject.Maximum, New JsonPropertyNameAttribute("high-limit"))
                propertyAttributes.AddAttribute(typedObject.Minimum, New JsonPropertyNameAttribute("low-limit"))
                ' SupportNullValue is sent as "allow-null" and UseRange as "use-range".
                propertyAttributes.AddAttribute(typedObject.SupportNullValue, New JsonPropertyNameAttribute("allow-null"))
                propertyAttributes.AddAttribute(typedObject.Unit, New JsonPropertyNameAttribute("unit"))
                propertyAttributes.AddAttribute(typedObject.UseRange, New JsonPropertyNameAttribute("use-range"))
            End If
        End Sub

#End Region
    End Class

End Namespace
