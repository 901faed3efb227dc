' Turns the custom actions of a simple SmartSense configuration into compiled custom action
' entries. The builder is created with the module's compilation output and the simple
' configuration. BuildCustomActions then fills a collection the caller supplies, taking the
' actions from the configuration and their register indices from the output.
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense.[Default]

Namespace Model.Configuration.IP.SmartSense.Compilation.Default
''' <summary>
''' Builds the compiled custom actions of a simple configuration
''' </summary>
Public Class SmartSenseCompilationCustomActionsBuilder
	Implements ISmartSenseCompilationCustomActionsBuilder

	Private m_ModuleOutput As SmartSenseModuleCompilationOutput
	Private m_SimpleConfig As SmartSenseSimpleConfigurationResource

	Public ReadOnly Property ModuleOutput() As SmartSenseModuleCompilationOutput Implements ISmartSenseCompilationCustomActionsBuilder.ModuleOutput
		Get
			Return m_ModuleOutput
		End Get
	End Property

	''' <summary>
	''' Private, so the base-typed configuration is reachable only through the interface; it returns
	''' the same object as SimpleConfig.
	''' </summary>
	Private ReadOnly Property Config() As SmartSenseConfigurationResource Implements ISmartSenseCompilationCustomActionsBuilder.Config
		Get
			Return SimpleConfig
		End Get
	End Property

	Public ReadOnly Property SimpleConfig() As SmartSenseSimpleConfigurationResource
		Get
			Return m_SimpleConfig
		End Get
	End Property

	Public Sub New(ByVal moduleOutput As SmartSenseModuleCompilationOutput, ByVal simpleConfig As SmartSenseSimpleConfigurationResource)
		m_ModuleOutput = moduleOutput
		m_SimpleConfig = simpleConfig
	End Sub

	Public Sub BuildCustomActions(ByVal compilationCustomActions As SmartSenseCompilationCustomActionCollection) Implements ISmartSenseCompilationCustomActionsBuilder.BuildCustomActions
		Dim customActionComponent As SmartSenseCustomActionComponent = SimpleConfig.CustomActionComponent.Value

		' Nothing is added when the collection is missing, custom actions are hidden, or no custom
		' action component is set.
		If compilationCustomActions IsNot Nothing AndAlso SimpleConfig.ShowCustomActions.Value AndAlso customActionComponent IsNot Nothing Then
			For Each holder As SmartSenseCustomActionHolder In customActionComponent.CustomActions.Value
				Dim customAction As SmartSenseCustomAction = holder.GetCustomAction()

				If customAction IsNot Nothing Then
					Dim compilationCustomAction As New SmartSenseCompilationCustomAction()
					' Index is the holder's position in the whole list, not a count of compiled
					' actions: with holders A, B, C where B has no action, A gets 0 and C gets 2.
					compilationCustomAction.Index.Value = customActionComponent.CustomActions.Value.IndexOf(DirectCast(holder, SmartSenseEntityCustomActionHolder))
					compilationCustomAction.ActionId.Value = customAction.ActionId
					compilationCustomAction.Name.Value = customAction.Name.Value
					' The register index is looked up in the module output's value registers for
					' the action's value, while the compiled action value is always 1.
					compilationCustomAction.ActionRegister.Value = ModuleOutput.ValueRegisters.GetValueRegisterIndex(customAction.ActionValue.Value.GetValue())
					compilationCustomAction.ActionValue.Value = 1
					compilationCustomActions.Add(compilationCustomAction)
				End If
			Next
		End If
	End Sub

End Class
End Namespace
