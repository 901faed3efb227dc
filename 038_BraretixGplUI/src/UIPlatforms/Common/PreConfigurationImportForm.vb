' Lets the user pick a stored preconfiguration that matches the type of a resource and loads its
' data into that resource. The constructor lists the names of preconfigurations whose
' ConfigurationType equals the resource's full type name. The OK handler fetches the holder again
' and reads the XML of the matching entry into the resource before closing with OK. Both steps go
' through the Application and Resource properties, which the constructor sets.
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Collections
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared.Properties

Namespace UIPlatforms.Common
Public Class PreConfigurationImportForm

    Public Sub New(ByVal app As GplApplication,ByVal resourceToImport As AdvancedConfigurableResource)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_Application = app
        m_Resource = resourceToImport
        Dim holder As PreConfigurationHolderResource = CType(Me.Application.ProjectManager.Project.ResourceManager.CreateInactiveResource(GetType(PreConfigurationHolderResource), 0), PreConfigurationHolderResource)
        For Each preConfig As PreConfiguration In holder.PreConfigurations.Value
            ' Matching compares the exact full type name, so preconfigurations saved for a base or
            ' derived type are not listed.
            If (preConfig.ConfigurationType.Value = Me.Resource.GetType().FullName) Then
                'We have a config of correct type
                Me.cboConfigurations.Items.Add(preConfig.Name.Value)
            End If
        Next

        'If the combo is empty, disable the ok button
        Me.btnOK.Enabled = (Me.cboConfigurations.Items.Count > 0)


    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' SelectedIndex is -1 when nothing is chosen, so this keeps SelectedItem.ToString below
        ' from running on Nothing.
        If (Me.cboConfigurations.SelectedIndex = -1) Then
            MessageBox.Show( "You must first select a configuration.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If

        Dim holder As PreConfigurationHolderResource = CType(Me.Application.ProjectManager.Project.ResourceManager.CreateInactiveResource(GetType(PreConfigurationHolderResource), 0), PreConfigurationHolderResource)
        For Each preConfig As PreConfiguration In holder.PreConfigurations.Value
            If (preConfig.ConfigurationType.Value = Me.Resource.GetType().FullName) Then
                'We have a config of correct type
                If (preConfig.Name.Value = Me.cboConfigurations.SelectedItem.ToString) Then
                    ' If several matching entries share the selected name, each is read in turn,
                    ' so the last one wins for values they both set.
                    ObjectXmlHelper.ReadFromXml(Me.Resource, preConfig.ConfigurationData.Value)
                End If
            End If
        Next

        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

    Private m_Application As GplApplication
    Public ReadOnly Property Application() As GplApplication
        Get
            Return Me.m_Application
        End Get
    End Property

    Private m_Resource As AdvancedConfigurableResource
    Public ReadOnly Property Resource() As AdvancedConfigurableResource
        Get
            Return Me.m_Resource
        End Get
    End Property
End Class
End Namespace
