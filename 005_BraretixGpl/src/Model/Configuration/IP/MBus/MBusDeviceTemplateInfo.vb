' Holds an M-Bus device template: a polling period and a list of points. It is filled either from
' a template XML node or from a device resource, and SaveToNode writes it back. The XML has a
' PollingPeriod element and Points/Point elements, with one attribute per point property. Validate
' rejects a template with no points.
Imports System.Xml
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml

Namespace Model.Configuration.IP.MBus
    Public Class MBusDeviceTemplateInfo
        Inherits TemplateInfo

        ''' <summary>
        ''' These two names form the "Points/Point" path that LoadFromNode reads and the elements
        ''' that SaveToNode writes.
        ''' </summary>
        Private Const TemplatePointsRootNodeName As String = "Points"
        Private Const TemplatePointsNodesName As String = "Point"

        Dim m_PollingPeriod As Integer
        ''' <summary>
        ''' Points returns this list itself, so callers can change the template's contents through
        ''' it.
        ''' </summary>
        Dim m_Points As New List(Of MBusPoint)

        Public ReadOnly Property PollingPeriod As Integer
            Get
                Return m_PollingPeriod
            End Get
        End Property

        Public ReadOnly Property Points As List(Of MBusPoint)
            Get
                Return m_Points
            End Get
        End Property

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(templateNode As Xml.XmlNode)
            MyBase.New()

            LoadFromNode(templateNode)
        End Sub

        Public Sub New(deviceResource As MBusDeviceResource)
            MyBase.New()

            LoadFromDevice(deviceResource)
        End Sub

        Public Sub LoadFromNode(templateNode As XmlNode)
            ' If the PollingPeriod element is missing, the resource's default polling period is
            ' used.
            m_PollingPeriod = CInt(XmlTools.GetElementValue("PollingPeriod", templateNode, MBusDeviceResource.PollingPeriodDefaultValue))

            ' Clearing first means a reload replaces the points instead of adding to them.
            Points.Clear()

            Dim pointNodes As Xml.XmlNodeList = templateNode.SelectNodes(TemplatePointsRootNodeName + "/" + TemplatePointsNodesName)
            For Each pointNode As XmlNode In pointNodes
                Dim point As New MBusPoint
                Try
                    ' Validators stay off while the properties are assigned one by one. Finally
                    ' turns them back on even if a conversion throws. That exception then
                    ' propagates, and the point being read is never added.
                    point.PropertyValidatorsEnabled = False

                    point.Name.Value = XmlTools.GetAttributeValue("Name", pointNode, String.Empty)

                    ' Each attribute is named after the property's own Name, and the property's
                    ' DefaultValue is used when the attribute is absent.
                    point.Index.Value = CInt(XmlTools.GetAttributeValue(point.Index.Name, pointNode, point.Index.DefaultValue))

                    point.FunctionField.Value = CType(CInt(XmlTools.GetAttributeValue(point.FunctionField.Name, pointNode, point.FunctionField.DefaultValue)), MBusPointFunctionField)

                    point.Tariff.Value = CInt(XmlTools.GetAttributeValue(point.Tariff.Name, pointNode, point.Tariff.DefaultValue))

                    point.StorageNumber.Value = CLng(XmlTools.GetAttributeValue(point.StorageNumber.Name, pointNode, point.StorageNumber.DefaultValue))

                    point.DeviceSubunit.Value = CInt(XmlTools.GetAttributeValue(point.DeviceSubunit.Name, pointNode, point.DeviceSubunit.DefaultValue))

                    Dim vifStr As String = XmlTools.GetAttributeValue(point.Vif.Name, pointNode, point.Vif.DefaultValue)

                    Dim parseVifValue As Long
                    ' Vif is stored as hex text and clamped to one byte. "1A3" parses to 419,
                    ' which is above 255, so Vif becomes 0xFF. If parsing fails, Vif keeps the
                    ' value the new point started with.
                    If NumericRepresentationHelper.TryParseNumber(vifStr, NumericRepresentation.Hexadecimal, parseVifValue) Then
                        If parseVifValue > &HFFL Then
                            point.Vif.Value = CByte(&HFF)
                        Else
                            point.Vif.Value = CByte(parseVifValue)
                        End If
                    End If

                    point.Unit.Value = CInt(XmlTools.GetAttributeValue(point.Unit.Name, pointNode, point.Unit.DefaultValue))

                    point.AdditionalInfo.Value = CInt(XmlTools.GetAttributeValue(point.AdditionalInfo.Name, pointNode, point.AdditionalInfo.DefaultValue))

                    ' Vife is upper-cased. The null-conditional operator leaves it Nothing when
                    ' there is no value.
                    point.Vife.Value = XmlTools.GetAttributeValue(point.Vife.Name, pointNode, point.Vife.DefaultValue)?.ToUpper

                    point.VifeUnit.Value = CType(CInt(XmlTools.GetAttributeValue(point.VifeUnit.Name, pointNode, point.VifeUnit.DefaultValue)), Braretix.Network.Data.Units.EngineeringUnits)

                    point.Multiplier.Value = CSng(XmlTools.GetAttributeValue(point.Multiplier.Name, pointNode, point.Multiplier.DefaultValue))
                Finally
                    point.PropertyValidatorsEnabled = True
                End Try

                Points.Add(point)
            Next
        End Sub

        ''' <summary>
        ''' Unlike LoadFromNode, this method appends without clearing Points. The constructor that
        ''' calls it starts with an empty list.
        ''' </summary>
        Public Sub LoadFromDevice(deviceResource As MBusDeviceResource)
            m_PollingPeriod = deviceResource.PollingPeriod.Value

            For Each point In deviceResource.Points.Value
                Dim pointCopy As MBusPoint = Platform.CreateSurrogateInstance(Of MBusPoint)(deviceResource.DevicePlatform, point)
                Points.Add(pointCopy)
            Next
        End Sub

        ''' <summary>
        ''' Expects an empty node, as MBusDeviceTemplateFile.Save provides. An existing Points
        ''' element is reused, but PollingPeriod is always appended.
        ''' </summary>
        Public Sub SaveToNode(templateNode As Xml.XmlNode)
            Dim pointsNode As XmlNode = templateNode.SelectSingleNode(TemplatePointsRootNodeName)
            If pointsNode Is Nothing Then
                pointsNode = XmlTools.AppendElement(templateNode, TemplatePointsRootNodeName)
            End If

            XmlTools.AppendElement(templateNode, "PollingPeriod").InnerText = CStr(PollingPeriod)

            For Each point As MBusPoint In Points

                Dim pointNode As XmlNode = XmlTools.AppendElement(pointsNode, TemplatePointsNodesName)

                XmlTools.SetAttributeValue("Name", pointNode, point.Name.Value)
                XmlTools.SetAttributeValue(point.Index.Name, pointNode, point.Index.Value)
                XmlTools.SetAttributeValue(point.FunctionField.Name, pointNode, point.FunctionField.Value)
                XmlTools.SetAttributeValue(point.Tariff.Name, pointNode, point.Tariff.Value)
                XmlTools.SetAttributeValue(point.StorageNumber.Name, pointNode, point.StorageNumber.Value)
                XmlTools.SetAttributeValue(point.DeviceSubunit.Name, pointNode, point.DeviceSubunit.Value)

                ' Vif is written as hex, matching the parse in LoadFromNode.
                XmlTools.SetAttributeValue(point.Vif.Name, pointNode, NumericRepresentationHelper.NumberToString(point.Vif.Value, NumericRepresentation.Hexadecimal))

                XmlTools.SetAttributeValue(point.Unit.Name, pointNode, point.Unit.Value)
                XmlTools.SetAttributeValue(point.AdditionalInfo.Name, pointNode, point.AdditionalInfo.Value)

                ' When Vife is Nothing the attribute is left out, and LoadFromNode then falls back
                ' to the default.
                If point.Vife.Value IsNot Nothing Then
                    XmlTools.SetAttributeValue(point.Vife.Name, pointNode, point.Vife.Value.ToUpper())
                End If

                XmlTools.SetAttributeValue(point.VifeUnit.Name, pointNode, point.VifeUnit.Value)

                XmlTools.SetAttributeValue(point.Multiplier.Name, pointNode, point.Multiplier.Value)

                pointsNode.AppendChild(pointNode)
            Next
        End Sub

        Public Overrides Sub Validate()
            ' A template with no points throws InvalidConfigurationException.
            If Points.Count <= 0 Then
                Throw New InvalidConfigurationException("The M-Bus template does not contain points.")
            End If
        End Sub
    End Class
End Namespace
