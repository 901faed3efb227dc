' Modal dialog that lets the user pick a BACnet device model from templates supplied by the
' caller. The caller fills SupportedDeviceModels before the form loads. Load then lists only
' BACnet templates that are not the default, and the Format handler labels obsolete ones. Closing
' is cancelled until OK with a selection or Cancel approves it, after which SelectedModelType
' gives the chosen template's model type.
Imports System.Collections.Generic
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates

Namespace Startup
Public Partial Class BacnetDeviceModelTypeSelector


    ''' <summary>
    ''' The caller adds templates through SupportedDeviceModels. This must happen before Load,
    ''' because the combo box is filled only once, there.
    ''' </summary>
    Private m_SupportedDeviceModels As New List(Of DeviceTemplate)
    ''' <summary>
    ''' Stays False until a button handler approves closing. FormClosing cancels every close while
    ''' it is False, including the title-bar close button.
    ''' </summary>
    Private m_CanClose As Boolean

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

#Region "Properties"
    ''' <summary>
    ''' Returns String.Empty when nothing is selected, for example after Cancel.
    ''' </summary>
    Public ReadOnly Property SelectedModelType() As String
        Get
            If cboModels.SelectedItem Is Nothing Then
                Return String.Empty
            End If

            Return CType(cboModels.SelectedItem, DeviceTemplate).ModelType
        End Get
    End Property

    Public ReadOnly Property SupportedDeviceModels() As List(Of DeviceTemplate)
        Get
            Return m_SupportedDeviceModels
        End Get
    End Property

#End Region

#Region "Event Handlers"

    Private Sub DeviceModelTypeSelector_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' ModelName is the default display text; cboModels_Format replaces it for each
        ' DeviceTemplate item.
        cboModels.DisplayMember = "ModelName"
        For Each model As DeviceTemplate In SupportedDeviceModels
            ' A template is listed only if it is BACnet and not marked IsDefault, so a default
            ' BACnet template is skipped.
            If (model.Type = DeviceTemplateType.Bacnet) Then
                If Not model.IsDefault Then
                    cboModels.Items.Add(model)
                End If
            End If
        Next
    End Sub

    Private Sub DeviceModelTypeSelector_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        e.Cancel = Not m_CanClose
    End Sub

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        ' With no selection the dialog stays open, because m_CanClose remains False.
        If cboModels.SelectedItem Is Nothing Then
            MessageBox.Show("A model type must be selected.", [Shared].Runtime.ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            m_CanClose = True
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        m_CanClose = True
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub cboModels_Format(sender As Object, e As ListControlConvertEventArgs) Handles cboModels.Format
        Dim d As DeviceTemplate = TryCast(e.ListItem, DeviceTemplate)
        If d IsNot Nothing Then
            ' For example, an obsolete template named X is shown as "X (obsolete)".
            If d.Obsolete Then
                e.Value = d.ModelName & " (obsolete)"
            Else
                e.Value = d.ModelName
            End If
        End If
    End Sub

#End Region

End Class
End Namespace
