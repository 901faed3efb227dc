' Lets the user pick a firmware file for the upgrade wizard, check it, and unlock the Next button
' only when it passes. Both ShowPage and the browse button run ValidateFileSelection, which parses
' the file at the text box path and stores it in the shared UpgradeFirmwareWizardData. It then
' fills in the detail fields and checks the file's model against the first selected device.
' CanChangePage runs the same check again when moving forward and copies the force-update choice
' into the wizard data. Wizard must be set before the page is shown or validated, because these
' methods read it directly.
Imports System.IO
Imports Braretix.Gpl.Info.Odm
Imports Braretix.Gpl.Model.Platforms.Bacnet
Imports Braretix.Shared.Runtime
Imports Braretix.Win.Wizard

Namespace UIPlatforms.Bacnet.FirmwareUpgrade
Public Class FileSelection
    Implements IWizardPage
    Private m_Wizard As WizardManager
    Private m_Application As GplApplication
    ''' <summary>
    ''' Holds the most recently parsed file and is replaced on each validation.
    ''' </summary>
    Private m_FirmwareFile As FirmwareFile

    Private m_PageMapIcon As Image

    Public Property Application As GplApplication
        Get
            Return m_Application
        End Get
        Set(value As GplApplication)
            m_Application = value
        End Set
    End Property


    Public Property Wizard As WizardManager Implements IWizardPage.Wizard
        Get
            Return m_Wizard
        End Get
        Set(ByVal Value As WizardManager)
            m_Wizard = Value
        End Set
    End Property


    Public Function CanCancel() As Boolean Implements IWizardPage.CanCancel
        Return True
    End Function


    Public ReadOnly Property CanBeShown As Boolean Implements IWizardPage.CanBeShown
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property ControlToDisplay As Control Implements IWizardPage.ControlToDisplay
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Going back is allowed without any check, so the user can leave a bad selection. Going
    ''' forward parses the file again, so a file that has changed or been removed since it was
    ''' picked is caught here.
    ''' </summary>
    Public Function CanChangePage(ByVal direction As PageChangeDirection) As Boolean Implements IWizardPage.CanChangePage

        If direction = PageChangeDirection.Backward Then
            Return True
        End If

        Try
            If ValidateFileSelection(txtFirmwareBinaryFile) = False Then

                m_Wizard.BlockControlButtons(ControlButtons.[Next])
                Return False
            End If

            ' ForceUpdate is written only on a successful forward move, so going back leaves the
            ' earlier value in the wizard data.
            m_Wizard.GetData(Of UpgradeFirmwareWizardData).ForceUpdate = cbForceUpdate.Checked
            Return True
        Catch ex As Exception
            MessageBox.Show("An error occurred while reading the selected files." & Environment.NewLine & ex.Message, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

    End Function

    Public ReadOnly Property MapDescription As String Implements IWizardPage.MapDescription
        Get
            Return "Select firmware file"
        End Get
    End Property
    Public ReadOnly Property PageDescription() As String Implements IWizardPage.PageDescription
        Get
            Return "Select firmware upgrade files"
        End Get
    End Property

    Public ReadOnly Property PageImage() As Image Implements IWizardPage.PageImage
        Get
            Return Nothing
        End Get
    End Property

    Public Property PageMapIcon As Image Implements IWizardPage.PageMapIcon
        Get
            Return m_PageMapIcon
        End Get
        Set(value As Image)
            m_PageMapIcon = value
        End Set
    End Property

    Public Sub ShowPage() Implements IWizardPage.ShowPage

        'Whenever user comes to this page, Check if firmware file is selected.
        If m_Wizard.GetData(Of UpgradeFirmwareWizardData).FirmwareFile IsNot Nothing Then

            txtFirmwareBinaryFile.Text = m_Wizard.GetData(Of UpgradeFirmwareWizardData).FirmwareFile.FileInfo.FullName

            If ValidateFileSelection(txtFirmwareBinaryFile) = False Then
                m_Wizard.BlockControlButtons(ControlButtons.[Next])
            Else
                m_Wizard.BlockControlButtons(ControlButtons.None)
            End If
        Else

            m_Wizard.BlockControlButtons(ControlButtons.[Next])

            lblModelStatus.Text = String.Empty
            lblCrcStatus.Text = String.Empty
            lblOverallStatus.Text = String.Empty
        End If

    End Sub


    Private Sub btnFirmwareBinaryFile_Click(sender As Object, e As EventArgs) Handles btnFirmwareBinaryFile.Click

        ' The name is cleared first so the dialog opens empty unless the current text box path
        ' still points to an existing file. The filter shows the template name and matches only
        ' the firmware extension.
        ofdFirmwareFile.FileName = String.Empty
        ofdFirmwareFile.Filter = OdmInfo.FirmwareFileTemplateName & " (*" & OdmInfo.FirmwareFileExtension & ")|*" & OdmInfo.FirmwareFileExtension

        Try
            If File.Exists(txtFirmwareBinaryFile.Text) Then
                ofdFirmwareFile.FileName = txtFirmwareBinaryFile.Text
            End If
        Catch ex As Exception
            MessageBox.Show("An error occurred while reading the selected files." & Environment.NewLine & ex.Message, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End Try

        ' Cancelling the dialog leaves the text box and the button state unchanged.
        If ofdFirmwareFile.ShowDialog() = DialogResult.OK Then

            txtFirmwareBinaryFile.Text = ofdFirmwareFile.FileName
            txtFirmwareBinaryFile.Focus()

            If ValidateFileSelection(txtFirmwareBinaryFile) = False Then
                m_Wizard.BlockControlButtons(ControlButtons.[Next])
            Else
                m_Wizard.BlockControlButtons(ControlButtons.None)
            End If

        End If
    End Sub


    Private Function ValidateFileSelection(ByVal textBox As TextBox) As Boolean

        Try
            m_FirmwareFile = New FirmwareFile(textBox.Text)
            ' The file is stored in the wizard data before the model check, so an incompatible
            ' file stays there too. It is the False result that blocks Next. When the constructor
            ' throws, this line never runs and the wizard data keeps the file stored before.
            m_Wizard.GetData(Of UpgradeFirmwareWizardData).FirmwareFile = m_FirmwareFile

            If m_FirmwareFile.FileStatus = FirmwareStatus.ValidFirmware Then
                '*********************************************
                'update UI

                txtProductRevision.Text = m_FirmwareFile.ProductRevision.ToString
                txtModelType.Text = m_FirmwareFile.ModelTemplate.ModelName
                txtFirmwareVersion.Text = m_FirmwareFile.Version.ToString
                txtFirmwareSize.Text = String.Format("{0} bytes", m_FirmwareFile.FirmwareSize).ToString

                txtFileCrc.Text = "CRC check successful"
                txtModelType.Text = m_FirmwareFile.ModelTemplate.ModelName
                lblCrcStatus.Text = "OK"
                lblCrcStatus.ForeColor = Color.Green
                lblModelStatus.Text = ""
                lblOverallStatus.Text = ""


                Dim modelId As String = String.Empty
                ' Compatibility is checked only against the first selected device. Without the
                ' information service, modelId stays empty and the Device comparison fails unless
                ' ModelType is empty too.
                Dim info = m_Wizard.GetData(Of UpgradeFirmwareWizardData).SelectedDevices.Item(0).GetService(Of Network.Data.Services.IDatabaseDeviceInformationService)()
                If info IsNot Nothing Then
                    modelId = info.ModelId
                End If

                ' Select Case True runs the first case whose condition is True. A template type
                ' other than Device or Bacnet skips the model check and still reaches the ready
                ' status below.
                Select Case True
                    Case m_FirmwareFile.ModelTemplate.Type = Gpl.Model.Platforms.Common.DeviceTemplates.DeviceTemplateType.Device
                        ' The True argument makes the comparison ignore case, so "ab12" matches
                        ' "AB12".
                        If String.Compare(m_FirmwareFile.ModelType, modelId, True) <> 0 Then
                            UpdateStatusFault("Incompatible firmware with the current device", lblModelStatus)
                            Return False
                        Else
                            UpdateStatusReady(Nothing, lblModelStatus)
                        End If
                    Case m_FirmwareFile.ModelTemplate.Type = Gpl.Model.Platforms.Common.DeviceTemplates.DeviceTemplateType.Bacnet
                        If m_FirmwareFile.IsSupportedForDownload(modelId) = False Then
                            UpdateStatusFault("Unsupported firmware by the current device", lblModelStatus)
                            Return False
                        Else
                            UpdateStatusReady(Nothing, lblModelStatus)
                        End If
                End Select


                'End BACnet Platform compatibility validation
                '*******************************************

            End If
        Catch ex As FirmwareValidationException

            ' A parse failure shows its message as the overall result, blanks every detail field
            ' and marks the overall status Fail. The model and CRC labels are cleared rather than
            ' set to Fail.
            txtOverall.Text = ex.Message

            txtProductRevision.Text = ""
            txtModelType.Text = ""
            txtFileCrc.Text = ""
            txtFirmwareVersion.Text = ""
            txtFirmwareSize.Text = ""

            lblOverallStatus.Text = "Fail"
            lblOverallStatus.ForeColor = Color.Red

            lblModelStatus.Text = ""
            lblCrcStatus.Text = ""


            Return False
        End Try

        ' With Nothing as the label, UpdateStatusReady sets the overall status and message instead
        ' of a single label.
        UpdateStatusReady("Firmware ready for download", Nothing)

        Return True

    End Function

    ''' <summary>
    ''' When given a label, only that label is set to OK and the message is ignored. When given
    ''' Nothing, the overall label is set to OK and the message goes into txtOverall.
    ''' </summary>
    Private Sub UpdateStatusReady(ByVal message As String, statusLabel As Label)

        If statusLabel IsNot Nothing Then
            statusLabel.Text = "OK"
            statusLabel.ForeColor = Color.Green
        Else
            txtOverall.Text = message
            lblOverallStatus.Text = "OK"
            lblOverallStatus.ForeColor = Color.Green
        End If
    End Sub

    ''' <summary>
    ''' Unlike UpdateStatusReady, this always sets the overall status to Fail and writes the
    ''' message, and also marks the given label when there is one.
    ''' </summary>
    Private Sub UpdateStatusFault(ByVal message As String, statusLabel As Label)
        If statusLabel IsNot Nothing Then
            statusLabel.Text = "Fail"
            statusLabel.ForeColor = Color.Red
        End If

        lblOverallStatus.Text = "Fail"
        lblOverallStatus.ForeColor = Color.Red

        txtOverall.Text = message
    End Sub

End Class
End Namespace
