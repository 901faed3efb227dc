' Fills a compiled schedule group definition from the schedule component of a simple
' configuration. Unlike the light and sunblind builders, it always produces exactly one compiled
' group. That group holds one compiled schedule for each configured schedule that resolves to a
' schedule resource. The XML writer declared here adds nothing to its base writer.
Imports Braretix.Shared.Properties
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Tools
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense.Default

Namespace Model.Configuration.IP.SmartSense.Compilation.Default
#Region "SmartSenseCompilationScheduleGroupDefinitionBuilder"
    Public Class SmartSenseCompilationScheduleGroupDefinitionBuilder
        Implements ISmartSenseCompilationGroupDefinitionBuilder

#Region "Attributes"

        Private m_ModuleOutput As SmartSenseModuleCompilationOutput

        Private m_SimpleConfig As SmartSenseSimpleConfigurationResource

#End Region 'Attributes

#Region "Properties"
        Public ReadOnly Property ModuleOutput As SmartSenseModuleCompilationOutput Implements ISmartSenseCompilationGroupDefinitionBuilder.ModuleOutput
            Get
                Return m_ModuleOutput
            End Get
        End Property

        Private ReadOnly Property ISmartSenseCompilationGroupDefinitionBuilder_Config As SmartSenseConfigurationResource Implements ISmartSenseCompilationGroupDefinitionBuilder.Config
            Get
                Return SimpleConfig
            End Get

        End Property

        Public ReadOnly Property SimpleConfig As SmartSenseSimpleConfigurationResource
            Get
                Return m_SimpleConfig
            End Get
        End Property

#End Region 'Properties

#Region "Constructors"

        Public Sub New(ByVal moduleOutput As SmartSenseModuleCompilationOutput, ByVal simpleConfig As SmartSenseSimpleConfigurationResource)
            m_ModuleOutput = moduleOutput
            m_SimpleConfig = simpleConfig
        End Sub

#End Region 'Constructors

#Region "Methods"

        Public Sub BuildGroupDefinition(ByVal compilationGroupDefinition As SmartSenseCompilationGroupDefinition) Implements ISmartSenseCompilationGroupDefinitionBuilder.BuildGroupDefinition
            Dim grpDef = TryCast(compilationGroupDefinition, SmartSenseCompilationScheduleGroupDefinition)
            ' The null-conditional operator turns a missing ScheduleComponent into Nothing instead
            ' of an exception.
            Dim scheduleComponent = SimpleConfig.ScheduleComponent?.Value
            ' On a wrong target type, hidden schedules or no component, the method returns without
            ' writing anything, so Enabled keeps its previous value.
            If grpDef Is Nothing OrElse SimpleConfig.GetEffectiveShowSchedulesValue() = False OrElse scheduleComponent Is Nothing Then Return

            grpDef.Enabled.Value = True
            grpDef.Name.Value = String.Empty
            grpDef.ScheduleMode.Value = scheduleComponent.ScheduleMode.Value

            ' The single group uses fixed index 0 and id 0, and all schedules are collected under
            ' it.
            Dim grp = New SmartSenseCompilationScheduleGroup
            grp.Index.Value = 0
            grp.GroupId.Value = 0
            ' The group name is the description attached to the current ScheduleMode enum member.
            grp.Name.Value = EnumTools.GetEnumMemberDescription(scheduleComponent.ScheduleMode.ValueType, scheduleComponent.ScheduleMode.Value)
            grp.AccessRightRoleName.Value = scheduleComponent.GetAccessRightRoleName()

            For Each objectSchedule In scheduleComponent.Schedules.Value
                Dim scheduleResource = objectSchedule.GetScheduleResource()
                ' Schedules without a resource are skipped, but Index below still comes from
                ' IndexOf. If the second of three is skipped, the output holds indexes 0 and 2.
                If scheduleResource Is Nothing Then Continue For
                Dim schedule = New SmartSenseCompilationSchedule()
                schedule.Index.Value = scheduleComponent.Schedules.Value.IndexOf(objectSchedule)
                schedule.Name.Value = objectSchedule.Name.Value
                ' The resource index is shifted to a 1-based instance number, so resource index 0
                ' is written as 1.
                schedule.ResourceInstance.Value = scheduleResource.Index + 1
                schedule.ScheduleType.Value = scheduleResource.GetScheduleValueType()
                schedule.ScheduleValueMinValue.Value = objectSchedule.ScheduleValueMinValue.Value
                schedule.ScheduleValueMaxValue.Value = objectSchedule.ScheduleValueMaxValue.Value
                schedule.ScheduleValueIncrement.Value = objectSchedule.GetScheduleValueIncrementValue()
                schedule.ScheduleValueUnit.Value = objectSchedule.ScheduleValueUnit.Value

                grp.Schedules.Value.Add(schedule)
            Next

            ' The group is added even when every schedule was skipped and its Schedules list is
            ' empty.
            compilationGroupDefinition.Groups.Value.Add(grp)
        End Sub

#End Region 'Methods

    End Class
#End Region

#Region "SmartSenseCompilationScheduleGroupDefinitionXmlWriter"
    Public Class SmartSenseCompilationScheduleGroupDefinitionXmlWriter
        Inherits SmartSenseCompilationGroupDefinitionXmlWriter

    End Class
#End Region
End Namespace
