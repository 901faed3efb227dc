' Edits one Neuron Chip network variable input in a dialog through a bound object panel, and on OK
' saves it, sends it to the device and marks the project changed. Load binds the panel to
' Resource, shows or hides the "bound" warning, and applies any customized warning image. Resource
' and UIPlatform must be set before the form loads, because Load and OK dereference them. Closing
' the form by any path calls Cancel on the panel.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.NeuronChip
Imports Braretix.Gpl.Model.Platforms.NeuronChip

Imports Braretix.Shared.Runtime

Namespace UIPlatforms.NeuronChip
Public Class NetworkVariableInputConfiguration
    Public Property Resource() As NeuronChipNetworkVariableInput
        Get
            Return m_Resource
        End Get
        Set(ByVal value As NeuronChipNetworkVariableInput)
            m_Resource = value
        End Set
    End Property
    Dim m_Resource As NeuronChipNetworkVariableInput

    Public Property UIPlatform() As NeuronChipUIPlatform
        Get
            Return m_UIPlatform
        End Get
        Set(ByVal value As NeuronChipUIPlatform)
            m_UIPlatform = value
        End Set
    End Property
    Dim m_UIPlatform As NeuronChipUIPlatform

    Private Sub NetworkVariableInputConfiguration_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath()
        ' The title shows Index plus one, so Index 0 appears as "Network Variable Input 1
        ' Configuration".
        Text = "Network Variable Input " & (m_Resource.Index + 1) & " Configuration"

        objPanel.ObjectToBind = m_Resource

        ' Initialize form's objects
        InitializeScreen()

        ' Assign customized feature
        UpdateImages()
    End Sub

    Private Sub UpdateImages()

        ' Dispose all current images outside customizable properties
        Dim oDisposeList As New List(Of Drawing.Bitmap)

        ' The image is replaced only when a customized value exists. The old bitmap is disposed
        ' only after the new one is assigned, so the control never shows a disposed image.
        If CustomizablePropertyManager.Exists(Me.GetType(), "Warning") Then
            If Not picWarning.Image Is Nothing Then
                oDisposeList.Add(picWarning.Image)
            End If
            picWarning.Image = CustomizablePropertyManager.GetPropertyValue(Me.GetType(), "Warning")
        End If

        CustomizablePropertyManager.DisposeImages(oDisposeList.ToArray())
    End Sub


    Private Sub NetworkVariableInputConfiguration_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles MyBase.FormClosed
        ' Cancel edit (also rollback save)
        objPanel.Cancel()
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        ' While the panel reports an error, OK does nothing and the dialog stays open.
        If Not objPanel.IsInError Then
            Try
                Cursor = Cursors.WaitCursor
                ' Save panel
                objPanel.Save()

                ' Send the new configuration to the device
                m_Resource.ConfigureDeviceAsync(m_Resource.DevicePlatform)

                m_UIPlatform.Application.ProjectManager.Project.NotifyProjectChanged()

                DialogResult = Windows.Forms.DialogResult.OK
                Close()
            Catch oConfEx As InvalidConfigurationException
                ' Configuration errors show their own message. Any other exception is wrapped in a
                ' generic resource text. In both cases Close is skipped, so the user can correct
                ' the values.
                MessageBox.Show(oConfEx.Message, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Catch ex As Exception
                MessageBox.Show(String.Format(My.Resources.UI_Strings.General_ConfigurationErrorOccured, vbNewLine & ex.Message), ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                Cursor = Cursors.Default
            End Try
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Close()
    End Sub

#Region " Intialization "
    Private Sub InitializeScreen()
        ' DirectCast throws InvalidCastException if the project's platform is not a
        ' NeuronChipPlatform.
        Dim oNV = DirectCast(m_Resource.ResourceManager.Project.DevicePlatform, NeuronChipPlatform).GetNetworkVariable(m_Resource.Index, False)

        ' The label and the picture are both driven by the same bound state, so they are always
        ' shown or hidden together.
        lblIsBoundWarning.Visible = Network.Data.Lon.NetworkVariableExtensions.IsBound(oNV)
        picWarning.Visible = Network.Data.Lon.NetworkVariableExtensions.IsBound(oNV)

    End Sub

#End Region

End Class
End Namespace
