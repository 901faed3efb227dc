Imports System.Xml

Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates


Namespace Model.Platforms.IP.SmartSense.Default
    ''' <summary>
    ''' Provides a support for the ''smartsensesimpleconfiguration'' template component.
    ''' </summary>
    ''' <remarks>
    ''' This component provides access to the SmartSense simple configuration properties.
    ''' </remarks>
    Public Class SmartSenseSimpleConfigurationComponent
        Inherits DeviceTemplateComponent
        Implements ISmartSenseSimpleConfigurationComponent

        ''' <summary>
        ''' Gets a value indicating whether simple configuration ''showSummary'' property is browsable.
        ''' </summary>
        ''' <value>
        ''' <c>true</c> if simple configuration ''showSummary'' property is browsable, <c>false</c> otherwise.
        ''' </value>
        ''' <remarks />
        Private _ShowSummaryBrowsable As Boolean

        ''' <summary>
        ''' Gets a value indicating whether simple configuration ''showSummary'' property value should matched its default value.
        ''' </summary>
        ''' <value>
        '''   <c>true</c> if simple configuration ''showSummary'' property value should matched its default value, <c>false</c> otherwise.
        ''' </value>
        ''' <remarks />
        Private _ShowSummaryDefaultValue As Boolean

        ''' <summary>
        ''' Gets a value indicating whether simple configuration ''showLight'' property value should matched its default value.
        ''' </summary>
        ''' <value>
        '''   <c>true</c> if simple configuration ''showLight'' property value should matched its default value, <c>false</c> otherwise.
        ''' </value>
        ''' <remarks />
        Private _ShowLightDefaultValue As Boolean

        ''' <summary>
        ''' Gets a value indicating whether simple configuration ''temperatureSetpointSupportAutoMode'' property is browsable.
        ''' </summary>
        ''' <value>
        ''' <c>true</c> if simple configuration ''temperatureSetpointSupportAutoMode'' property is browsable, <c>false</c> otherwise.
        ''' </value>
        ''' <remarks />
        Private _TemperatureSetpointSupportAutoModeBrowsable As Boolean

        ''' <summary>
        ''' Gets a value indicating whether simple configuration ''showHvacMode'' property is browsable.
        ''' </summary>
        ''' <value>
        ''' <c>true</c> if simple configuration ''showHvacMode'' property is browsable, <c>false</c> otherwise.
        ''' </value>
        ''' <remarks />
        Private _ShowHvacModeBrowsable As Boolean

        ''' <summary>
        ''' Gets a value indicating whether simple configuration ''showTechnicianMenu'' property is browsable.
        ''' </summary>
        ''' <value>
        ''' <c>true</c> if simple configuration ''showTechnicianMenu'' property is browsable, <c>false</c> otherwise.
        ''' </value>
        ''' <remarks />
        Private _ShowTechnicianMenuBrowsable As Boolean

        ''' <summary>
        ''' Gets a value indicating whether simple configuration ''showSchedules'' property is browsable.
        ''' </summary>
        ''' <value>
        ''' <c>true</c> if simple configuration ''showSchedules'' property is browsable, <c>false</c> otherwise.
        ''' </value>
        ''' <remarks />
        Private _ShowSchedulesBrowsable As Boolean

        ''' <summary>
        ''' Gets a value indicating whether simple configuration ''fanSpeedModeSupportOnOff'' property is browsable.
        ''' </summary>
        ''' <value>
        ''' <c>true</c> if simple configuration ''fanSpeedModeSupportOnOff'' property is browsable, <c>false</c> otherwise.
        ''' </value>
        ''' <remarks />
        Private _FanSpeedModeSupportOnOff As Boolean

        ''' <summary>
        ''' Gets a value indicating whether simple configuration ''showSummary'' property is browsable.
        ''' </summary>
        ''' <value>
        ''' <c>true</c> if simple configuration ''showSummary'' property is browsable, <c>false</c> otherwise.
        ''' </value>
        ''' <remarks />
        Public ReadOnly Property ShowSummaryBrowsable As Boolean Implements ISmartSenseSimpleConfigurationComponent.ShowSummaryBrowsable
            Get
                Return Me._ShowSummaryBrowsable
            End Get
        End Property

        ''' <summary>
        ''' Gets a value indicating whether simple configuration ''showSummary'' property value should matched its default value.
        ''' </summary>
        ''' <value>
        '''   <c>true</c> if simple configuration ''showSummary'' property value should matched its default value, <c>false</c> otherwise.
        ''' </value>
        ''' <remarks />
        Public ReadOnly Property ShowSummaryDefaultValue As Boolean Implements ISmartSenseSimpleConfigurationComponent.ShowSummaryDefaultValue
            Get
                Return Me._ShowSummaryDefaultValue
            End Get
        End Property

        ''' <summary>
        ''' Gets a value indicating whether simple configuration ''showLight'' property value should matched its default value.
        ''' </summary>
        ''' <value>
        '''   <c>true</c> if simple configuration ''showLight'' property value should matched its default value, <c>false</c> otherwise.
        ''' </value>
        ''' <remarks />
        Public ReadOnly Property ShowLightDefaultValue As Boolean Implements ISmartSenseSimpleConfigurationComponent.ShowLightDefaultValue
            Get
                Return Me._ShowLightDefaultValue
            End Get
        End Property

        ''' <summary>
        ''' Gets a value indicating whether simple configuration ''temperatureSetpointSupportAutoMode'' property is browsable.
        ''' </summary>
        ''' <value>
        ''' <c>true</c> if simple configuration ''temperatureSetpointSupportAutoMode'' property is browsable, <c>false</c> otherwise.
        ''' </value>
        ''' <remarks />
        Public ReadOnly Property TemperatureSetpointSupportAutoModeBrowsable As Boolean Implements ISmartSenseSimpleConfigurationComponent.TemperatureSetpointSupportAutoModeBrowsable
            Get
                Return Me._TemperatureSetpointSupportAutoModeBrowsable
            End Get
        End Property

        ''' <summary>
        ''' Gets a value indicating whether simple configuration ''showHvacMode'' property is browsable.
        ''' </summary>
        ''' <value>
        ''' <c>true</c> if simple configuration ''showHvacMode'' property is browsable, <c>false</c> otherwise.
        ''' </value>
        ''' <remarks />
        Public ReadOnly Property ShowHvacModeBrowsable As Boolean Implements ISmartSenseSimpleConfigurationComponent.ShowHvacModeBrowsable
            Get
                Return Me._ShowHvacModeBrowsable
            End Get
        End Property

        ''' <summary>
        ''' Gets a value indicating whether simple configuration ''showTechnicianMenu'' property is browsable.
        ''' </summary>
        ''' <value>
        ''' <c>true</c> if simple configuration ''showTechnicianMenu'' property is browsable, <c>false</c> otherwise.
        ''' </value>
        ''' <remarks />
        Public ReadOnly Property ShowTechnicianMenuBrowsable As Boolean Implements ISmartSenseSimpleConfigurationComponent.ShowTechnicianMenuBrowsable
            Get
                Return Me._ShowTechnicianMenuBrowsable
            End Get
        End Property

        ''' <summary>
        ''' Gets a value indicating whether simple configuration ''showSchedules'' property is browsable.
        ''' </summary>
        ''' <value>
        ''' <c>true</c> if simple configuration ''showSchedules'' property is browsable, <c>false</c> otherwise.
        ''' </value>
        ''' <remarks />
        Public ReadOnly Property ShowSchedulesBrowsable As Boolean Implements ISmartSenseSimpleConfigurationComponent.ShowSchedulesBrowsable
            Get
                Return Me._ShowSchedulesBrowsable
            End Get
        End Property

        ''' <summary>
        ''' Gets a value indicating whether simple configuration ''fanSpeedModeSupportOnOff'' property is browsable.
        ''' </summary>
        ''' <value>
        ''' <c>true</c> if simple configuration ''fanSpeedModeSupportOnOff'' property is browsable, <c>false</c> otherwise.
        ''' </value>
        ''' <remarks />
        Public ReadOnly Property FanSpeedModeSupportOnOff As Boolean Implements ISmartSenseSimpleConfigurationComponent.FanSpeedModeSupportOnOff
            Get
                Return Me._FanSpeedModeSupportOnOff
            End Get
        End Property

        ''' <summary>
        ''' Initializes a new instance of the <see cref="SmartSenseSimpleConfigurationComponent" /> class.
        ''' </summary>
        ''' <param name="node">
        ''' The node containing the component description.
        ''' </param>
        ''' <param name="template">
        ''' The template to which this component belongs.
        ''' </param>
        ''' <remarks />
        Public Sub New(ByVal node As XmlNode, ByVal template As DeviceTemplate)
            ' Every flag is read once here from the template node and then exposed read-only. A
            ' later change to the node is not seen by this instance.
            MyBase.New(node, template)

            ' A flag is true only when the attribute text, lowered, equals "true", so "TRUE"
            ' counts but "yes" or "1" gives false. The third argument is the fallback text used
            ' for the comparison.
            _ShowSummaryBrowsable = template.TemplateManager.GetAttributeValue("showSummaryBrowsable", node, "false").ToLower() = "true"
            _ShowSummaryDefaultValue = template.TemplateManager.GetAttributeValue("showSummaryDefaultValue", node, "false").ToLower() = "true"
            ' Unlike the showSummary flags, this one falls back to "true". A template that leaves
            ' the attribute out still gets showLight's default as true.
            _ShowLightDefaultValue = template.TemplateManager.GetAttributeValue("showLightDefaultValue", node, "true").ToLower() = "true"

            _TemperatureSetpointSupportAutoModeBrowsable = template.TemplateManager.GetAttributeValue("temperatureSetpointSupportAutoModeBrowsable", node, "false").ToLower() = "true"
            _ShowHvacModeBrowsable = template.TemplateManager.GetAttributeValue("showHvacModeBrowsable", node, "false").ToLower() = "true"
            ' showTechnicianMenuBrowsable also falls back to "true". Every other browsable flag
            ' here falls back to "false", so the menu is offered unless a template turns it off.
            _ShowTechnicianMenuBrowsable = template.TemplateManager.GetAttributeValue("showTechnicianMenuBrowsable", node, "true").ToLower() = "true"
            _ShowSchedulesBrowsable = template.TemplateManager.GetAttributeValue("showSchedulesBrowsable", node, "false").ToLower() = "true"
            ' The attribute and property names have no "Browsable" suffix, but the documentation
            ' treats the value as browsability. The names must stay exactly as written to match
            ' existing templates.
            _FanSpeedModeSupportOnOff = template.TemplateManager.GetAttributeValue("fanSpeedModeSupportOnOff", node, "false").ToLower() = "true"
        End Sub
    End Class

End Namespace
