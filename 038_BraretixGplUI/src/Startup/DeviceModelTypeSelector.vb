' Lets the user pick one device template from a dialog. The caller fills SupportedDeviceModels
' before the form loads. On load, only templates whose Type is None and that are not the default
' go into the combo box, and the Format handler labels the obsolete ones. Closing is refused
' unless the OK or Cancel button sets m_CanClose first. SelectedTemplate and SelectedModelType
' then read the combo's selection.
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Shared.Runtime

Namespace Startup
Public Class DeviceModelTypeSelector

    Private m_SupportedDeviceModels As New List(Of DeviceTemplate)()

    ''' <summary>
    ''' Stays False until a button handler runs, so FormClosing cancels any other close, such as the
    ''' title-bar close button.
    ''' </summary>
    Private m_CanClose As Boolean

    Public ReadOnly Property SelectedTemplate As DeviceTemplate
        Get
            Return TryCast(Me.cboModels.SelectedItem, DeviceTemplate)
        End Get
    End Property

    Public ReadOnly Property SelectedModelType As String
        Get
            Dim _SelectedTemplate = SelectedTemplate
            ' Returns Nothing when no item is selected, so callers must check before using the
            ' value.
            Return If(_SelectedTemplate Is Nothing, Nothing, _SelectedTemplate.ModelType)
        End Get
    End Property

    Public ReadOnly Property SupportedDeviceModels As List(Of DeviceTemplate)
        Get
            Return m_SupportedDeviceModels
        End Get
    End Property

    Private Sub DeviceModelTypeSelector_Load(Sender As Object, e As EventArgs) Handles Me.Load
        Me.cboModels.DisplayMember = "ModelName"

        For Each _DeviceTemplate As DeviceTemplate In Me.SupportedDeviceModels
            ' A default template, or one with any Type other than None, is left out of the list
            ' even though it is supported.
            If (_DeviceTemplate.Type = DeviceTemplateType.None AndAlso _DeviceTemplate.IsDefault = False) Then
                Me.cboModels.Items.Add(_DeviceTemplate)
            End If
        Next
    End Sub

    Private Sub DeviceModelTypeSelector_FormClosing(Sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        e.Cancel = Not m_CanClose
    End Sub

    Private Sub OK_Button_Click( Sender As Object, e As EventArgs) Handles OK_Button.Click
        If Me.cboModels.SelectedItem Is Nothing Then
            MessageBox.Show("A model type must be selected.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If

        ' Must be set before Close is called, or FormClosing would cancel this close.
        m_CanClose = True

        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click( Sender As Object, e As EventArgs) Handles Cancel_Button.Click
        m_CanClose = True

        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub cboModels_Format( Sender As Object, e As ListControlConvertEventArgs) Handles cboModels.Format
        Dim _DeviceTemplate As DeviceTemplate = TryCast(e.ListItem, DeviceTemplate)
        If _DeviceTemplate IsNot Nothing Then
            ' An obsolete template named X is shown as X (obsolete). Items that are not templates
            ' keep their default text.
            If _DeviceTemplate.Obsolete Then
                e.Value = _DeviceTemplate.ModelName & " (obsolete)"
            Else
                e.Value = _DeviceTemplate.ModelName
            End If
        End If
    End Sub
End Class
End Namespace
