' Extends the object-resource JSON mapping to BacnetIPObjectValueResource. The provider builds on
' the object-resource provider: it hides the controller-specific and reportable properties, names
' the COV, persistence and broadcast fields, and names the optional alarm property. The reader
' adds a read of ControllerSpecific from the General section after the inherited reads. The writer
' only narrows the handled type, so its output comes from the inherited writer applying these
' attributes.
Imports Braretix.Shared
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Configuration.IP
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization
    Public Class IP2ObjectValueResourceJsonAttributeProvider
        Inherits IP2ObjectResourceJsonAttributeProvider

        Public Overrides Function CanProvide(objectType As System.Type) As Boolean
            ' This provider is narrower than its base and only claims value resources and their
            ' subclasses.
            Return GetType(BacnetIPObjectValueResource).IsAssignableFrom(objectType)
        End Function

        Public Overrides Sub GetPropertiesAttributes(container As Properties.IObjectPropertyContainer, propertyAttributes As Properties.DynamicAttributesDictionary(Of Properties.ObjectProperty))
            ' The base provider hides and renames the object-resource properties before the
            ' value-specific ones are handled.
            MyBase.GetPropertiesAttributes(container, propertyAttributes)

            Dim valueResource = TryCast(container, BacnetIPObjectValueResource)
            If valueResource IsNot Nothing Then
                ' ControllerSpecific is hidden as an ordinary property, yet the reader still fills
                ' it from the General section explicitly.
                propertyAttributes.AddAttribute(valueResource.ControllerSpecific, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(valueResource.ReportableType, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(valueResource.ReportableFormat, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(valueResource.ReportableTrendLogImage, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(valueResource.ReportableAlarmImage, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(valueResource.Persist16, New JsonPropertyNameAttribute("persist-16"))
                propertyAttributes.AddAttribute(valueResource.BroadcastMode, New JsonPropertyNameAttribute("broadcast-mode"))
                propertyAttributes.AddAttribute(valueResource.CovMinSendTime, New JsonPropertyNameAttribute("cov-min-send-time"))
                ' CovPeriod is written under "cov-max-send-time", a name that does not follow from
                ' the property name.
                propertyAttributes.AddAttribute(valueResource.CovPeriod, New JsonPropertyNameAttribute("cov-max-send-time"))

                ' AlarmProperty can be Nothing, so it is only named when present.
                If valueResource.AlarmProperty IsNot Nothing Then
                    propertyAttributes.AddAttribute(valueResource.AlarmProperty, New JsonPropertyNameAttribute("alarm"))
                End If
            End If
        End Sub
    End Class

    <ObjectAttributeProvider(GetType(IP2ObjectValueResourceJsonAttributeProvider))>
    Public Class IP2ObjectValueResourceBacnetJsonReader
        Inherits IP2ObjectResourceBacnetJsonReader

        Public Overloads Property ObjectToRead() As BacnetIPObjectValueResource
            Set(value As BacnetIPObjectValueResource)
                MyBase.ObjectToRead = value
            End Set
            Get
                Return DirectCast(MyBase.ObjectToRead, BacnetIPObjectValueResource)
            End Get
        End Property

        Public Overrides Function CanRead(objectType As System.Type) As Boolean
            Return GetType(BacnetIPObjectValueResource).IsAssignableFrom(objectType)
        End Function

        Protected Overrides Sub ReadVirtualPropertiesFromJObject(rootNode As Newtonsoft.Json.Linq.JContainer)
            ' The base reads the trend-log flag and its own virtual properties first.
            MyBase.ReadVirtualPropertiesFromJObject(rootNode)

            ' Same lookup as for the trend-log flag; a missing token leaves ControllerSpecific
            ' unchanged.
            Dim controllerSpecificProperty As JProperty = rootNode.SelectToken(String.Concat("General.", AttributeResolver.GetJsonPropertyName(ObjectToRead.ControllerSpecific)))?.Parent

            If controllerSpecificProperty IsNot Nothing Then
                ObjectToRead.ControllerSpecific.Value = controllerSpecificProperty.Value
            End If
        End Sub
    End Class

    <ObjectAttributeProvider(GetType(IP2ObjectValueResourceJsonAttributeProvider))>
    Public Class IP2ObjectValueResourceBacnetJsonWriter
        Inherits IP2ObjectResourceBacnetJsonWriter

        Public Overloads Property ObjectToWrite() As BacnetIPObjectValueResource
            Set(value As BacnetIPObjectValueResource)
                MyBase.ObjectToWrite = value
            End Set
            Get
                Return DirectCast(MyBase.ObjectToWrite, BacnetIPObjectValueResource)
            End Get
        End Property

        ''' <summary>
        ''' No write steps are overridden; output comes entirely from the base writer with this
        ''' class's provider attributes.
        ''' </summary>
        Public Overrides Function CanWrite(objectType As System.Type) As Boolean
            Return GetType(BacnetIPObjectValueResource).IsAssignableFrom(objectType)
        End Function
    End Class
End Namespace
