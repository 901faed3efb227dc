' Provides the BACnet SmartVue configuration window, which hands its resource to an embedded scene
' configurator that does the editing. Validation compiles the scene against the resource's config
' and applies the resulting register bindings. Sending to the device first applies any register
' renames to matching register blocks in the project, then calls the base send. The resource must
' be a BacnetSmartVueModuleResource, because each path casts it to that type.
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Shared.Runtime
Imports Braretix.Gpl.Model.Shapes
Namespace UIPlatforms.Bacnet
Public Class BacnetSmartVueConfiguration
    Inherits BacnetResourceConfiguration


    Public Overrides Property Resource As Braretix.Gpl.Model.Configuration.AdvancedConfigurableResource
        Get
            Return MyBase.Resource
        End Get
        Set(value As Braretix.Gpl.Model.Configuration.AdvancedConfigurableResource)
            ' The base is set before the configurator, and CType throws InvalidCastException for
            ' any other resource type, after the base value is already stored.
            MyBase.Resource = value
            SmartVueSceneConfigurator1.Resource = CType(value, BacnetSmartVueModuleResource)
        End Set
    End Property

    Private Sub BacnetSmartVueConfiguration_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath()
        SmartVueSceneConfigurator1.Application = Me.Application
        SmartVueSceneConfigurator1.BackColor = Color.White
        CustomizablePropertyManager.InvokeMethod("Window", Me)
    End Sub

    Private Sub btnOK_Click(sender As Object, e As System.EventArgs) Handles btnOK.Click
        If Not btnOK.Focused Then
            btnOK.Focus()
        End If
    End Sub

    Private Sub btnResetConfig_Click(sender As Object, e As EventArgs) Handles btnResetConfig.Click
        ' Button2 makes No the default answer, so pressing Enter does not reset.
        If MessageBox.Show("You are about to reset all ComSensors to their default configuration." & Environment.NewLine & "Do you want to continue?", ApplicationInformation.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
            Try
                Me.Cursor = Cursors.WaitCursor
                Me.SmartVueSceneConfigurator1.ResetConfiguration()
            Finally
                ' Runs even if the reset throws, so the wait cursor is always cleared.
                Me.Cursor = Cursors.Default
            End Try
        End If
    End Sub

    Public Overrides Function PerformValidation() As Boolean
        Dim compilationOutput As Braretix.Gpl.Model.Configuration.Common.SmartVueCompilationOutput = SmartVueSceneConfigurator1.SceneManager.Compile(CType(Resource, BacnetSmartVueModuleResource).Config)
        ' Bindings go to both the resource and its config before failure is checked, so they are
        ' applied even when compilation fails.
        CType(Resource, BacnetSmartVueModuleResource).CompileRegisterBindings(compilationOutput)
        CType(Resource, BacnetSmartVueModuleResource).Config.CompileRegisterBindings(compilationOutput)
        If compilationOutput.CompilationFailed Then
            SmartVueSceneConfigurator1.CompilationOutput = compilationOutput
            SmartVueSceneConfigurator1.InitializeErrorsView()
            ' Scrolls the menu to the errors node so the user sees why validation returned False.
            SmartVueSceneConfigurator1.utwMenu.Nodes("CompilationErrors").BringIntoView()
            Return False
        Else
            DirectCast(Resource, BacnetSmartVueModuleResource).ValidateAlarmLimits()
            Return True
        End If

    End Function

    Protected Overrides Sub SendConfigurationToDevice()
        If (SmartVueSceneConfigurator1.RegisterNamesHasChanged) Then
            Dim bacnetSmartVueRegisters As List(Of Shape) = Application.ProjectManager.Project.GetShapesOfType(GetType(Model.Shapes.Blocks.Bacnet.BacnetSmartVueRegister), True, False)

            For Each support As Model.Shapes.Blocks.Bacnet.BacnetSmartVueRegister In bacnetSmartVueRegisters
                For Each change As KeyValuePair(Of String, String) In SmartVueSceneConfigurator1.RegisterNameChanges
                    ' Names match ignoring case. A change applies only when its key equals the
                    ' name at the start of the scan.
                    If (String.Equals(support.Register, change.Key, StringComparison.InvariantCultureIgnoreCase)) Then
                        support.Register = change.Value
                        ' Each block is renamed at most once per call, so with changes A→B and
                        ' B→C, a block named A ends as B, not C.
                        Exit For
                    End If
                Next
            Next
        End If
        ' Renames are applied before the base send runs.
        MyBase.SendConfigurationToDevice()
    End Sub

End Class
End Namespace
