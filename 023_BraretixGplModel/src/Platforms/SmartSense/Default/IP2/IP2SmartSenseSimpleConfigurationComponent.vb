' Builds an IP2 SmartSense simple-configuration component from a template XML node, turning eight
' optional attributes into read-only Boolean flags exposed through
' ISmartSenseSimpleConfigurationComponent. The base DeviceRestComponent is built first from the
' same node and template. The flags are then set once in the constructor and cannot change
' afterwards.
Imports System.Xml
Imports Braretix.Gpl.Model.Platforms.IP.SmartSense.Default
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Gpl.Model.Platforms.IP2.DeviceTemplates

Namespace Platforms.SmartSense.Default.IP2
    Public Class IP2SmartSenseSimpleConfigurationComponent
        Inherits DeviceRestComponent
        Implements ISmartSenseSimpleConfigurationComponent

#Region "ISmartSenseSimpleConfigurationComponent Implementation"

        ''' <summary>
        ''' Each of these is a read-only auto-property whose hidden backing field, named with a
        ''' leading underscore, is written only by the constructor.
        ''' </summary>
        Public ReadOnly Property ShowSummaryBrowsable As Boolean Implements ISmartSenseSimpleConfigurationComponent.ShowSummaryBrowsable
        Public ReadOnly Property ShowSummaryDefaultValue As Boolean Implements ISmartSenseSimpleConfigurationComponent.ShowSummaryDefaultValue
        Public ReadOnly Property ShowLightDefaultValue As Boolean Implements ISmartSenseSimpleConfigurationComponent.ShowLightDefaultValue
        Public ReadOnly Property TemperatureSetpointSupportAutoModeBrowsable As Boolean Implements ISmartSenseSimpleConfigurationComponent.TemperatureSetpointSupportAutoModeBrowsable
        Public ReadOnly Property ShowHvacModeBrowsable As Boolean Implements ISmartSenseSimpleConfigurationComponent.ShowHvacModeBrowsable
        Public ReadOnly Property ShowTechnicianMenuBrowsable As Boolean Implements ISmartSenseSimpleConfigurationComponent.ShowTechnicianMenuBrowsable
        Public ReadOnly Property ShowSchedulesBrowsable As Boolean Implements ISmartSenseSimpleConfigurationComponent.ShowSchedulesBrowsable
        Public ReadOnly Property FanSpeedModeSupportOnOff As Boolean Implements ISmartSenseSimpleConfigurationComponent.FanSpeedModeSupportOnOff

#End Region

        ''' <summary>
        ''' The constructor dereferences template and its TemplateManager for every flag, and the
        ''' same node goes to the base constructor and to each attribute lookup.
        ''' </summary>
        Public Sub New(ByVal node As XmlNode, ByVal template As DeviceTemplate)
            MyBase.New(node, template)
            ' Each value is lower-cased and compared to "true", so "True" or "TRUE" give True,
            ' while "1", "yes" or any other text gives False; the third argument is the fallback
            ' handed to GetAttributeValue.
            _ShowSummaryBrowsable = template.TemplateManager.GetAttributeValue("showSummaryBrowsable", node, "false").ToLower() = "true"
            _ShowSummaryDefaultValue = template.TemplateManager.GetAttributeValue("showSummaryDefaultValue", node, "false").ToLower() = "true"
            ' Unlike most flags, this one falls back to "true".
            _ShowLightDefaultValue = template.TemplateManager.GetAttributeValue("showLightDefaultValue", node, "true").ToLower() = "true"
            _TemperatureSetpointSupportAutoModeBrowsable = template.TemplateManager.GetAttributeValue("temperatureSetpointSupportAutoModeBrowsable", node, "false").ToLower() = "true"
            _ShowHvacModeBrowsable = template.TemplateManager.GetAttributeValue("showHvacModeBrowsable", node, "false").ToLower() = "true"
            ' This flag also falls back to "true", so the menu stays browsable unless the node
            ' sets some other value.
            _ShowTechnicianMenuBrowsable = template.TemplateManager.GetAttributeValue("showTechnicianMenuBrowsable", node, "true").ToLower() = "true"
            _ShowSchedulesBrowsable = template.TemplateManager.GetAttributeValue("showSchedulesBrowsable", node, "false").ToLower() = "true"
            _FanSpeedModeSupportOnOff = template.TemplateManager.GetAttributeValue("fanSpeedModeSupportOnOff", node, "false").ToLower() = "true"
        End Sub

    End Class
End Namespace
