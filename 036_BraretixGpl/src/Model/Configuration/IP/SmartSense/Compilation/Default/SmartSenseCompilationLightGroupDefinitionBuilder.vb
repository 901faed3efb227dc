' Fills a compiled light group definition from the light settings of a simple configuration.
' BuildGroupDefinition acts only when the target is a SmartSenseCompilationLightGroupDefinition.
' If lights are shown and a light group definition is configured, it enables the target and copies
' the name and global light mode. Each command and feedback value becomes a register index through
' ModuleOutput.ValueRegisters. It then appends one compiled group per configured light group.
' Otherwise it only clears Enabled.
Imports Braretix.Shared.Properties
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Tools
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense.Default

Namespace Model.Configuration.IP.SmartSense.Compilation.Default
#Region "SmartSenseCompilationLightGroupDefinitionBuilder"
    Public Class SmartSenseCompilationLightGroupDefinitionBuilder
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

        ''' <summary>
        ''' Explicit implementation that hands SimpleConfig to callers of the interface's Config,
        ''' typed there as SmartSenseConfigurationResource.
        ''' </summary>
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

        ''' <summary>
        ''' Both references are stored unchecked, so a Nothing argument only fails later, when
        ''' BuildGroupDefinition dereferences it.
        ''' </summary>
        Public Sub New(ByVal moduleOutput As SmartSenseModuleCompilationOutput, ByVal simpleConfig As SmartSenseSimpleConfigurationResource)
            m_ModuleOutput = moduleOutput
            m_SimpleConfig = simpleConfig
        End Sub

#End Region 'Constructors

#Region "Methods"

        Public Sub BuildGroupDefinition(ByVal compilationGroupDefinition As SmartSenseCompilationGroupDefinition) Implements ISmartSenseCompilationGroupDefinitionBuilder.BuildGroupDefinition
            ' TryCast gives Nothing for any other kind of group definition, and the outer If then
            ' leaves the target completely untouched.
            Dim grpDef = TryCast(compilationGroupDefinition, SmartSenseCompilationLightGroupDefinition)
            ' The configured definition is resolved before the type check; a result of any other
            ' type than SmartSenseLightGroupDefinition counts as absent and leads to the disabled
            ' branch.
            Dim groupDefinition = TryCast(SimpleConfig.LightGroupDefinition.Value.GetGroupDefinition(), SmartSenseLightGroupDefinition)
            If grpDef IsNot Nothing Then
                If SimpleConfig.ShowLight.Value AndAlso groupDefinition IsNot Nothing Then
                    grpDef.Enabled.Value = True
                    grpDef.Name.Value = groupDefinition.Name.Value
                    grpDef.LightMode.Value = groupDefinition.GetGlobalLightMode()
                    ' Each configured value is replaced by its index in the module's value
                    ' register table, so the compiled output refers to registers rather than
                    ' values.
                    grpDef.GlobalLightCommandRegister.Value = ModuleOutput.ValueRegisters.GetValueRegisterIndex(groupDefinition.GlobalLightValue.Value.GetValue())
                    grpDef.GlobalLightFeedbackRegister.Value = ModuleOutput.ValueRegisters.GetValueRegisterIndex(groupDefinition.GlobalLightFeedbackValue.Value.GetValue())
                    For Each grp In groupDefinition.LightGroups.Value
                        Dim group As SmartSenseCompilationLightGroup = New SmartSenseCompilationLightGroup
                        ' Index is the position in the configured list found by IndexOf, so the
                        ' third light group gets 2.
                        group.Index.Value = groupDefinition.LightGroups.Value.IndexOf(grp)
                        group.GroupId.Value = grp.GroupId
                        group.Name.Value = grp.Name.Value
                        group.LightMode.Value = grp.LightMode.Value
                        group.LightCommandRegister.Value = ModuleOutput.ValueRegisters.GetValueRegisterIndex(grp.LightValue.Value.GetValue())
                        group.LightFeedbackRegister.Value = ModuleOutput.ValueRegisters.GetValueRegisterIndex(grp.LightFeedbackValue.Value.GetValue())

                        ' Groups are appended to whatever the target already holds; the list is
                        ' not cleared first.
                        compilationGroupDefinition.Groups.Value.Add(group)
                    Next
                Else
                    ' Lights hidden or no light group definition: only Enabled is cleared, and
                    ' name, mode and groups keep their previous values.
                    grpDef.Enabled.Value = False
                End If
            End If
        End Sub

#End Region 'Methods

    End Class
#End Region

End Namespace
