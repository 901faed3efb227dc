' Hosts a SmartVue scene configurator for a ShortStack module resource. Setting the resource also
' hands it to the embedded configurator, so both work on the same object. Validation compiles the
' scene configuration and applies the resulting register bindings. On failure it shows the errors
' in the configurator and blocks the accept. Before the base class sends the configuration,
' register renames made in the configurator are copied onto every matching register shape in the
' project.
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Plugins.Gpl
Imports Braretix.Gpl.Model.Shapes.Blocks.ShortStack
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Shared.Runtime

Namespace UIPlatforms.ShortStack
Public Class ShortStackSmartVueConfiguration

    Public Overrides Property Resource As Model.Configuration.AdvancedConfigurableResource
        Get
            Return MyBase.Resource
        End Get
        Set(value As Model.Configuration.AdvancedConfigurableResource)
            MyBase.Resource = value
            ' Forwarding here keeps the configurator in step whenever the form's resource is
            ' replaced.
            SmartVueSceneConfigurator1.Resource = value
        End Set
    End Property

    Private Sub ShortStackSmartVueConfiguration_Load(sender As Object, e As EventArgs) Handles Me.Load
        HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click

        ' Moving focus to OK raises the leave and validation events of whichever control had
        ' focus, so its pending edit is committed first.
        If btnOK.Focused = False Then
            btnOK.Focus()
        End If


    End Sub

    Private Sub btnResetConfig_Click(sender As Object, e As EventArgs) Handles btnResetConfig.Click
        ' Button2 makes "No" the default, so only an explicit Yes resets.
        If MessageBox.Show("You are about to reset all ComSensors to their default configuration." & Environment.NewLine & "Do you want to continue?", ApplicationInformation.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then

            Try
                Me.Cursor = Cursors.WaitCursor
                Me.SmartVueSceneConfigurator1.ResetConfiguration()
            Finally
                ' Runs in Finally so the wait cursor is cleared even if the reset throws.
                Me.Cursor = Cursors.Default
            End Try
        End If
    End Sub

    Public Overrides Function PerformValidation() As Boolean
        ' Compile must run first, because both binding calls below consume its output.
        Dim compilerOutput As SmartVueCompilationOutput = Me.SmartVueSceneConfigurator1.SceneManager.Compile(DirectCast(Me.Resource, ShortStackSmartVueModuleResource).Config)
        DirectCast(Me.Resource, ShortStackSmartVueModuleResource).CompileRegisterBindings(compilerOutput)
        DirectCast(Me.Resource, ShortStackSmartVueModuleResource).Config.CompileRegisterBindings(compilerOutput)
        If compilerOutput.CompilationFailed Then

            ' Storing the output before InitializeErrorsView lets the errors view list this
            ' compilation's errors, and scrolling to the CompilationErrors node shows them to the
            ' user.
            Me.SmartVueSceneConfigurator1.CompilationOutput = compilerOutput
            Me.SmartVueSceneConfigurator1.InitializeErrorsView()
            Me.SmartVueSceneConfigurator1.utwMenu.Nodes("CompilationErrors").BringIntoView()
            Return False
        End If
        Return True
    End Function

    Protected Overrides Sub SendConfigurationToDevice()
        If SmartVueSceneConfigurator1.RegisterNamesHasChanged Then
            Dim registerList As List(Of Model.Shapes.Shape) = Application.ProjectManager.Project.GetShapesOfType(GetType(ShortStackSmartVueRegister), True, False)

            ' Old names are matched case-insensitively. With a change "Temp"→"T1", a register
            ' named "temp" becomes "T1".
            For Each register As ShortStackSmartVueRegister In registerList
                For Each regNameChange In SmartVueSceneConfigurator1.RegisterNameChanges
                    If String.Equals(register.Register, regNameChange.Key, StringComparison.InvariantCultureIgnoreCase) Then
                        register.Register = regNameChange.Value
                        ' Stops after the first match, so a chain such as A→B and B→C renames a
                        ' register at most once per send.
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
