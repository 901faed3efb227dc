' Form that configures a SmartVue IP module resource and delegates scene editing to an embedded
' scene configurator. Setting Resource hands the same object to the configurator. Validation
' compiles the scenes and both sets of register bindings into one output; on failure it shows the
' errors and returns False. Before the base class sends the configuration, register renames made
' in the configurator are applied to the project's IPSmartVueRegister shapes.
Imports System.Windows.Forms
Imports Braretix.Win.Controls
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Runtime
Imports Braretix.Shared.Runtime
Imports Braretix.Shared
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.IP
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.UI

Public Class IPSmartVueConfiguration
	Inherits Braretix.Gpl.UI.UIPlatforms.ResourceConfiguration

	Public Overrides Property Resource() As Model.Configuration.AdvancedConfigurableResource
		Get
			Return MyBase.Resource
		End Get
		Set(ByVal value As Model.Configuration.AdvancedConfigurableResource)
			MyBase.Resource = value
			' Keeps the form and the configurator working on one resource object.
			Me.SmartVueSceneConfigurator1.Resource = value
		End Set
	End Property

    Private Sub BacnetSmartVueConfiguration_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath()
        Me.SmartVueSceneConfigurator1.Application = MyBase.Application
		Me.SmartVueSceneConfigurator1.BackColor = Color.White

		' Runs the "Window" customizations after the configurator has received its Application and
		' colour.
		CustomizablePropertyManager.InvokeMethod("Window", Me)
    End Sub

	Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
		If (Not Me.btnOK.Focused) Then
			Me.btnOK.Focus()
		End If

    End Sub

    Private Sub btnResetConfig_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnResetConfig.Click
        ' Button2 (No) is the default, so pressing Enter declines the reset. The Finally restores
        ' the cursor even if the reset throws.
        If MessageBox.Show("You are about to reset all ComSensors to their default configuration." _
                           & Environment.NewLine & "Do you want to continue?", ApplicationInformation.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
            Try
                ' Set the wait cursor on the host form
                Me.Cursor = Cursors.WaitCursor
                ' Reset the configuration
                Me.SmartVueSceneConfigurator1.ResetConfiguration()
            Finally
                ' Reset the cursor to the default for the host form
                Me.Cursor = Cursors.Default
            End Try
        End If
    End Sub

	Public Overrides Function PerformValidation() As Boolean
		Dim co As SmartVueCompilationOutput
		Dim res As Model.Configuration.IP.IPSmartVueModuleResource

		' Narrows the resource to IPSmartVueModuleResource; a resource of another type makes this
		' assignment throw.
		res = Me.Resource

		' One output collects the scene, custom-register and base-register results, so
		' CompilationFailed covers all three.
		co = Me.SmartVueSceneConfigurator1.SceneManager.Compile(res.Config)

		' We must compile the other resources
		' Compile custom registers.
		res.CompileRegisterBindings(co)

		' Compile the base resource registers
		res.Config.CompileRegisterBindings(co)

		If co.CompilationFailed = True Then
			Me.SmartVueSceneConfigurator1.CompilationOutput = co
			Me.SmartVueSceneConfigurator1.InitializeErrorsView()
			' Scrolls the configurator's menu to the CompilationErrors node so the errors shown
			' above are visible.
			Me.SmartVueSceneConfigurator1.utwMenu.Nodes("CompilationErrors").BringIntoView()

			Return False
		End If

		Return True

	End Function


	Protected Overrides Sub SendConfigurationToDevice()
		' For these particular resources...
		If Me.SmartVueSceneConfigurator1.RegisterNamesHasChanged Then
			' ...we need to find all SmartVueRegister shapes that reference registers of the changed name...
			Dim allShapes As List(Of Model.Shapes.Shape) = MyBase.Application.ProjectManager.Project.GetShapesOfType(GetType(IPSmartVueRegister), True, False)

			' Each shape takes at most one rename, the first case-insensitive key match in
			' enumeration order. For example, with renames Temp to T1 and T1 to T2 in that order,
			' a shape on "temp" becomes "T1" and is not chained on to "T2".
			For Each shape As IPSmartVueRegister In allShapes
				' ...and update them with the new register name
				For Each register As KeyValuePair(Of String, String) In Me.SmartVueSceneConfigurator1.RegisterNameChanges
					If String.Equals(shape.Register, register.Key, StringComparison.InvariantCultureIgnoreCase) Then
						shape.Register = register.Value
						Exit For
					End If
				Next
			Next
		End If

		' The base send runs whether or not any register names changed.
		MyBase.SendConfigurationToDevice()

    End Sub
End Class
