' Writes calendar and schedule resources to XML by passing each property to the base writer,
' except XmlConfiguration. That property is replaced by elements copied from the resource's own
' configuration XML. In each writer the path runs from WritePropertyToXmlNode to a type-specific
' method that parses GetSchedulerDeviceConfiguration and passes selected elements to
' ImportXmlNode. Nothing is written for that property when DisabledConfigureData is set or the
' configuration string is empty.
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml

Public Class BacnetIPCalendarResourceXmlWriter
    Inherits BacnetIPObjectResourceXmlWriter

    Public Shadows Property ObjectToWrite As BacnetIPCalendarResource
        Get
            Return CType(MyBase.ObjectToWrite, BacnetIPCalendarResource)
        End Get
        Set(ByVal value As BacnetIPCalendarResource)
            MyBase.ObjectToWrite = value
        End Set
    End Property

    Public Overrides Function CanWrite(ByVal objectType As Type) As Boolean
        Return GetType(BacnetIPCalendarResource).IsAssignableFrom(objectType)
    End Function

    Protected Overrides Sub WritePropertyToXmlNode(ByVal prop As ObjectProperty, ByVal node As Xml.XmlNode)
        ' A reference comparison picks out the configuration property so it bypasses the base
        ' writer.
        If prop Is ObjectToWrite.XmlConfiguration Then
            If ObjectToWrite.DisabledConfigureData Then Exit Sub
            Call WriteCalendarConfigureDataToXmlNode(node)
        Else
            Call MyBase.WritePropertyToXmlNode(prop, node)
        End If
    End Sub

    Private Sub WriteCalendarConfigureDataToXmlNode(ByVal node As Xml.XmlNode)
        Dim _config = ObjectToWrite.GetSchedulerDeviceConfiguration()
        If (Not String.IsNullOrEmpty(_config)) Then
            ' The target is found by an absolute path from the document root, not from node, so
            ' the output document must already hold a Calendar element with a Configuration child.
            Dim _configNode = node.OwnerDocument.SelectSingleNode("Calendar/Configuration")
            Dim _configDoc As New Xml.XmlDocument
            _configDoc.LoadXml(_config)

            ' The calendar source uses a Root element. DateList is appended before DateListName,
            ' and either one is skipped when absent.
            Call Me.ImportXmlNode(_configNode, _configDoc.SelectSingleNode("Root/DateList"))
            Call Me.ImportXmlNode(_configNode, _configDoc.SelectSingleNode("Root/DateListName"))

            ' Only the calendar writer re-indents the whole output document after importing.
            XmlTools.WriteIndentedXml(node.OwnerDocument)
        End If
    End Sub

    Private Sub ImportXmlNode(ByVal parentNode As Xml.XmlNode, ByVal importingNode As Xml.XmlNode)
        If (importingNode Is Nothing) Then Exit Sub
        ' ImportNode makes a deep copy owned by the output document. AppendChild needs this
        ' because a node from the separately parsed source document cannot be added directly.
        Call parentNode.AppendChild(parentNode.OwnerDocument.ImportNode(importingNode, True))
    End Sub

End Class

Public Class BacnetIPScheduleResourceXmlWriter
    Inherits BacnetIPObjectResourceXmlWriter

    Public Shadows Property ObjectToWrite As BacnetIPScheduleResource
        Get
            Return CType(MyBase.ObjectToWrite, BacnetIPScheduleResource)
        End Get
        Set(ByVal value As BacnetIPScheduleResource)
            MyBase.ObjectToWrite = value
        End Set
    End Property

    Public Overrides Function CanWrite(ByVal objectType As Type) As Boolean
        Return GetType(BacnetIPScheduleResource).IsAssignableFrom(objectType)
    End Function

    Protected Overrides Sub WritePropertyToXmlNode(ByVal prop As ObjectProperty, ByVal node As Xml.XmlNode)
        If prop Is ObjectToWrite.XmlConfiguration Then
            If ObjectToWrite.DisabledConfigureData Then Exit Sub
            Call WriteScheduleConfigureDataToXmlNode(node)
        Else
            Call MyBase.WritePropertyToXmlNode(prop, node)
        End If
    End Sub

    Private Sub WriteScheduleConfigureDataToXmlNode(ByVal node As Xml.XmlNode)
        Dim _config = ObjectToWrite.GetSchedulerDeviceConfiguration()
        If (Not String.IsNullOrEmpty(_config)) Then
            ' As with the calendar, this absolute path requires a Schedule element with a
            ' Configuration child to already exist in the output document.
            Dim _configNode = node.OwnerDocument.SelectSingleNode("Schedule/Configuration")
            Dim _configDoc As New Xml.XmlDocument
            _configDoc.LoadXml(_config)

            ' Unlike the calendar source, this source's root is Schedule. The six elements are
            ' appended in this order, and any that are missing are left out.
            Call Me.ImportXmlNode(_configNode, _configDoc.SelectSingleNode("Schedule/EffectivePeriod"))
            Call Me.ImportXmlNode(_configNode, _configDoc.SelectSingleNode("Schedule/ExceptionSchedule"))
            Call Me.ImportXmlNode(_configNode, _configDoc.SelectSingleNode("Schedule/WeeklySchedule"))
            Call Me.ImportXmlNode(_configNode, _configDoc.SelectSingleNode("Schedule/ScheduleStateText"))
            Call Me.ImportXmlNode(_configNode, _configDoc.SelectSingleNode("Schedule/ScheduleDefault"))
            Call Me.ImportXmlNode(_configNode, _configDoc.SelectSingleNode("Schedule/ExceptionScheduleName"))
        End If
    End Sub

    Private Sub ImportXmlNode(ByVal parentNode As Xml.XmlNode, ByVal node As Xml.XmlNode)
        If (node Is Nothing) Then Exit Sub
        Call parentNode.AppendChild(parentNode.OwnerDocument.ImportNode(node, True))
    End Sub

End Class
