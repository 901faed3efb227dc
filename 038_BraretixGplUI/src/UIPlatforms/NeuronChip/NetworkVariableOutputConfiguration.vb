' A dialog that edits one network variable output. On load it titles itself with the resource's
' index and binds the resource to a property panel. OK checks the panel, saves it into the
' resource, starts device configuration and marks the project changed before closing. Resource and
' UIPlatform must be set before the form is shown, because Load and OK use them.
Imports System.Windows.Forms
Imports Braretix.Gpl.Model.Configuration.NeuronChip

Namespace UIPlatforms.NeuronChip
Public Class NetworkVariableOutputConfiguration

#Region "Private Members"

    Private m_Resource As NeuronChipNetworkVariableOutput
    Private m_UIPlatform As NeuronChipUIPlatform

#End Region

#Region "Public Properties"

    Public Property Resource() As NeuronChipNetworkVariableOutput
        Get
            Return m_Resource
        End Get
        Set(ByVal value As NeuronChipNetworkVariableOutput)
            m_Resource = value
        End Set
    End Property

    Public Property UIPlatform() As NeuronChipUIPlatform
        Get
            Return m_UIPlatform
        End Get
        Set(ByVal value As NeuronChipUIPlatform)
            m_UIPlatform = value
        End Set
    End Property

#End Region

#Region "Form Events"

    Private Sub NetworkVariableOutputConfiguration_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath

        ' Addition binds tighter than &, so Index 0 gives the title "Network Variable Output 1
        ' Configuration".
        Me.Text = "Network Variable Output " & Resource.Index + 1 & " Configuration"
        objPanel.ObjectToBind = CType(Resource, Object)
    End Sub

    ''' <summary>
    ''' Runs on every close, including after a successful OK.
    ''' </summary>
    Private Sub NetworkVariableOutputConfiguration_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        objPanel.Cancel()
    End Sub

#End Region

#Region "Event Handlers"

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' A panel error keeps the dialog open with nothing saved.
        If objPanel.IsInError Then
            Return
        End If

        Try
            Me.Cursor = Cursors.WaitCursor
            objPanel.Save()
            ' Save runs first, so the device is configured with the values just edited.
            Resource.ConfigureDeviceAsync(Resource.DevicePlatform)

            m_UIPlatform.Application.ProjectManager.Project.NotifyProjectChanged()

            'Done
            DialogResult = System.Windows.Forms.DialogResult.OK
            Close()
        Catch Ex As Braretix.Gpl.Model.Configuration.InvalidConfigurationException
            MessageBox.Show(Ex.Message, Braretix.Shared.Runtime.ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch Ex As Exception
            MessageBox.Show(String.Format(My.Resources.UI_Strings.General_ConfigurationErrorOccured, vbCrLf & Ex.Message), Braretix.Shared.Runtime.ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Restores the cursor whether the save succeeded or failed.
            Me.Cursor = Cursors.Default
        End Try

    End Sub


    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Close()
    End Sub

#End Region

End Class
End Namespace
