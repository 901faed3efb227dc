' Adds XML attributes for object value resources on top of those from the base provider. When the
' container is an object value resource, the four reportable properties are hidden from XML,
' ControllerSpecific is placed under a General element, CovPeriod is written as CovMaxSendTime,
' and the alarm property, when present, gets its own element name.
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Shared.Properties

Namespace Configuration.IP
    Public Class BacnetIPObjectValueResourceXmlAttributeProvider
        Inherits BacnetIPObjectResourceXmlAttributeProvider

        Public Overrides Sub GetPropertiesAttributes(container As [Shared].Properties.IObjectPropertyContainer,
                                                     propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            MyBase.GetPropertiesAttributes(container, propertyAttributes)

            Dim resource As BacnetIPObjectValueResource = TryCast(container, BacnetIPObjectValueResource)
            If resource IsNot Nothing Then
                propertyAttributes.AddAttribute(resource.ReportableType, New XmlVisibleAttribute(False))
                propertyAttributes.AddAttribute(resource.ReportableFormat, New XmlVisibleAttribute(False))
                propertyAttributes.AddAttribute(resource.ReportableTrendLogImage, New XmlVisibleAttribute(False))
                propertyAttributes.AddAttribute(resource.ReportableAlarmImage, New XmlVisibleAttribute(False))
                ' The reader for these resources looks for ControllerSpecific under General/, so
                ' this path and that lookup must stay in step.
                propertyAttributes.AddAttribute(resource.ControllerSpecific, New XmlElementPathAttribute("General"))
                propertyAttributes.AddAttribute(resource.CovPeriod, New XmlElementNameAttribute("CovMaxSendTime"))
                If resource.AlarmProperty IsNot Nothing Then
                    propertyAttributes.AddAttribute(resource.AlarmProperty, New XmlElementNameAttribute(""))
                End If
            End If
        End Sub
    End Class
End Namespace
