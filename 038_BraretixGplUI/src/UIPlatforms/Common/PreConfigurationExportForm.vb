' Saves the given resource as a named pre-configuration in the project's pre-configuration holder
' resource. When OK is clicked, the handler checks the entered name and looks for an existing
' entry with that name. If one exists, it asks before overwriting it. It then stores the
' resource's full type name and its XML serialization, either in the existing entry or in a new
' one, saves that entry and closes the dialog with OK. A failed check or a declined overwrite
' leaves the dialog open with focus on the name box.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Tools
Imports Braretix.Shared.Properties

Namespace UIPlatforms.Common
Public Class PreConfigurationExportForm
	Private m_Application As GplApplication
	Private m_Resource As AdvancedConfigurableResource


	Public ReadOnly Property Application() As GplApplication
		Get
			Return m_Application
		End Get
	End Property

	Public ReadOnly Property Resource() As AdvancedConfigurableResource
		Get
			Return m_Resource
		End Get
	End Property

	Public Sub New(ByVal app As GplApplication, ByVal resourceToExport As AdvancedConfigurableResource)
		Me.InitializeComponent()
		Me.m_Application = app
		Me.m_Resource = resourceToExport
	End Sub

	Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
		' The holder is fetched with index 0 on every click, before the name is checked. Each
		' export therefore reads and updates the same holder.
		Dim configurationHolder As PreConfigurationHolderResource = CType(Application.ProjectManager.Project.ResourceManager.CreateInactiveResource(GetType(PreConfigurationHolderResource), 0), PreConfigurationHolderResource)
		Dim configurationName As String = tbConfiguration.Text.Trim()

		' Trim runs first, so a name made only of spaces counts as empty and is rejected.
		If String.IsNullOrEmpty(configurationName) Then
			MessageBox.Show("You must enter a configuration name.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
			tbConfiguration.Focus()
			Exit Sub
		End If
		' IndexOfAny returns -1 only when none of the characters occur. For example, "Line/A"
		' contains '/' and is rejected.
		If configurationName.IndexOfAny(System.IO.Path.GetInvalidFileNameChars) <> -1 Then
			MessageBox.Show(String.Format("You cannot use any of these characters in your configuration name:{0}{1}", Environment.NewLine, FileSystem.GetInvalidFileNameCharsString), ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
			tbConfiguration.Focus()
			Exit Sub
		End If

		' Names are compared exactly and case-sensitively, so "Setup" and "setup" are separate
		' entries. SingleOrDefault throws if the holder already contains two entries with the same
		' name.
		Dim configuration As PreConfiguration = configurationHolder.PreConfigurations.Value.SingleOrDefault(Function(config) config.Name.Value = configurationName)
		If configuration IsNot Nothing Then
			' MessageBoxDefaultButton.Button2 makes No the default, so pressing Enter does not
			' overwrite.
			If MessageBox.Show(String.Format("Configuration <{0}> already exists.{1}Do you want to overwrite it?", configurationName, Environment.NewLine), ApplicationInformation.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
				tbConfiguration.Focus()
				Exit Sub
			End If
		End If

		' Overwriting keeps the existing name and replaces the type and the data.
		If configuration IsNot Nothing Then
			configuration.ConfigurationType.Value = Me.Resource.GetType().FullName
			configuration.ConfigurationData.Value = ObjectXmlHelper.WriteToXml(Me.Resource)
		Else
			configuration = New PreConfiguration(configurationName, Me.Resource.GetType().FullName, ObjectXmlHelper.WriteToXml(Me.Resource))
			configurationHolder.PreConfigurations.Value.Add(configuration)
		End If
		' Both the overwrite and the new-entry paths reach this Save, so each change is persisted
		' here.
		configuration.Save()

		' Setting DialogResult to OK tells the ShowDialog caller that the export succeeded. The
		' earlier Exit Sub paths leave it unset.
		Me.DialogResult = DialogResult.OK
		Me.Close()
	End Sub
End Class
End Namespace
