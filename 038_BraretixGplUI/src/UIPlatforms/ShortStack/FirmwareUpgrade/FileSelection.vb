' Lets the user pick a firmware binary for a ShortStack upgrade, checks it against the first
' selected device, and uses the result to enable or block the wizard's Next button.
' ValidateFileSelection is the one check used by the browse button, by ShowPage when the page is
' shown again, and by CanChangePage before moving forward. It loads the file, stores it in the
' shared UpgradeFirmwareWizardData, fills the detail fields and sets the status labels through
' UpdateStatusReady or UpdateStatusFault. Wizard must be set before ShowPage or any validation
' runs, because each of them reads its data through m_Wizard.
Imports Braretix.Gpl.Info.Odm

Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.Common
Imports Braretix.Gpl.Model.Platforms.ShortStack
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates

Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon

Imports Braretix.Win.Wizard

Imports System.IO
Imports System.Drawing

Namespace UIPlatforms.ShortStack.FirmwareUpgrade
Public Class FileSelection
    Implements Braretix.Win.Wizard.IWizardPage

#Region " Class variables "
    Private m_Wizard As WizardManager
    Private m_DevicePlatform As Platform
    Private m_Application As GplApplication
    ''' <summary>
    ''' Last file parsed by ValidateFileSelection; it is replaced on every validation, even when the
    ''' file then turns out not to be valid.
    ''' </summary>
    Private m_FirmwareFile As FirmwareFile
    Private m_PageMapIcon As Image
#End Region

#Region " Properties "
    Public Property Application() As GplApplication
        Get
            Return m_Application
        End Get
        Set(ByVal value As GplApplication)
            m_Application = value
        End Set
    End Property
#End Region

#Region " Implementation of IWizardPage "
    Public Property Wizard() As Braretix.Win.Wizard.WizardManager Implements IWizardPage.Wizard
        Get
            Return m_Wizard
        End Get
        Set(ByVal value As WizardManager)
            m_Wizard = value
        End Set
    End Property

    Public ReadOnly Property CanBeShown() As Boolean Implements IWizardPage.CanBeShown
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property ControlToDisplay() As System.Windows.Forms.Control Implements IWizardPage.ControlToDisplay
        Get
            Return Me
        End Get
    End Property

    Public ReadOnly Property MapDescription() As String Implements IWizardPage.MapDescription
        Get
            Return "Select firmware file"
        End Get
    End Property

    Public ReadOnly Property PageDescription() As String Implements IWizardPage.PageDescription
        Get
            Return "Select firmware upgrade files"
        End Get
    End Property

    Public ReadOnly Property PageImage() As System.Drawing.Image Implements IWizardPage.PageImage
        Get
            Return Nothing
        End Get
    End Property

    Public Property PageMapIcon() As System.Drawing.Image Implements IWizardPage.PageMapIcon
        Get
            Return m_PageMapIcon
        End Get
        Set(ByVal value As System.Drawing.Image)
            m_PageMapIcon = value
        End Set
    End Property

    Public Function CanCancel() As Boolean Implements IWizardPage.CanCancel
        Return True
    End Function

    ''' <summary>
    ''' Going backward is always allowed without a check. Going forward re-validates the path in the
    ''' text box, so a path typed by hand is checked too. Any exception other than
    ''' FirmwareValidationException lands in the Catch, which shows a message and keeps the page.
    ''' </summary>
    Public Function CanChangePage(ByVal direction As Braretix.Win.Wizard.PageChangeDirection) As Boolean Implements IWizardPage.CanChangePage
        If direction = PageChangeDirection.Backward Then
            Return True
        End If

        Try
            If Not ValidateFileSelection(Me.txtFirmwareBinaryFile) Then
                m_Wizard.BlockControlButtons(ControlButtons.[Next])
                Return False
            End If

            ' Written only after validation passes, so a refused Next leaves the earlier
            ' force-update flag in the wizard data.
            m_Wizard.GetData(Of UpgradeFirmwareWizardData).ForceUpdate = Me.cbForceUpdate.Checked

            Return True
        Catch ex As Exception
            MessageBox.Show("An error occured while reading the selected files." + Environment.NewLine + ex.Message, [Shared].Runtime.ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' When the wizard data already holds a firmware file, as on returning to this page, its path
    ''' is restored and re-validated so the labels and the Next button match it. Otherwise the page
    ''' starts with Next blocked and the status labels empty.
    ''' </summary>
    Public Sub ShowPage() Implements IWizardPage.ShowPage
        If Not IsNothing(m_Wizard.GetData(Of UpgradeFirmwareWizardData).FirmwareFile) Then
            ' Retrieve firmware binary file
            Me.txtFirmwareBinaryFile.Text = m_Wizard.GetData(Of UpgradeFirmwareWizardData).FirmwareFile.FileInfo.FullName

            If Not ValidateFileSelection(Me.txtFirmwareBinaryFile) Then
                m_Wizard.BlockControlButtons(ControlButtons.[Next])
            Else
                m_Wizard.BlockControlButtons(ControlButtons.None)
            End If
        Else
            ' If doesn't come from the history, block 'next' button
            m_Wizard.BlockControlButtons(ControlButtons.[Next])

            Me.lblModelStatus.Text = String.Empty
            Me.lblCrcStatus.Text = String.Empty
            Me.lblOverallStatus.Text = String.Empty
        End If
    End Sub
#End Region

#Region " Control events "
    Private Sub btnFirmwareBinaryFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnFirmwareBinaryFile.Click
        ' Cleared so the dialog does not keep an old name when the text box path no longer exists.
        ' The filter shows only files with the ODM firmware extension.
        Me.ofdFirmwareFile.FileName = String.Empty
        Me.ofdFirmwareFile.Filter = OdmInfo.FirmwareFileTemplateName & " (*" & OdmInfo.FirmwareFileExtension & ")|*" & OdmInfo.FirmwareFileExtension

        Try
            ' The current text box path preselects the file in the dialog only if it still exists
            ' on disk.
            If IO.File.Exists(txtFirmwareBinaryFile.Text) Then
                Me.ofdFirmwareFile.FileName = Me.txtFirmwareBinaryFile.Text
            End If
        Catch ex As Exception
            MessageBox.Show("An error occured while reading the selected files." + Environment.NewLine + ex.Message, [Shared].Runtime.ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try

        ' Cancelling the dialog leaves the text box and the button state unchanged.
        If Me.ofdFirmwareFile.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Me.txtFirmwareBinaryFile.Text = Me.ofdFirmwareFile.FileName
            Me.txtFirmwareBinaryFile.Focus()

            If Not ValidateFileSelection(Me.txtFirmwareBinaryFile) Then
                m_Wizard.BlockControlButtons(ControlButtons.[Next])
            Else
                m_Wizard.BlockControlButtons(ControlButtons.None)
            End If
        End If
    End Sub
#End Region

#Region " Private helpers "
    ''' <summary>
    ''' Returns True only when the file status is ValidFirmware and its template type accepts the
    ''' device's program ID. Any other status, or a template type that is neither Device nor
    ''' Extension, falls through to the default False; for another status the labels are left
    ''' untouched. A FirmwareValidationException clears the detail fields and marks the overall
    ''' status Fail. Other exceptions reach the caller.
    ''' </summary>
    Private Function ValidateFileSelection(ByVal textBox As TextBox) As Boolean
        Try
            m_FirmwareFile = New FirmwareFile(textBox.Text)
            ' Stored before the status check, so the wizard data keeps even a file that fails, and
            ' ShowPage re-validates it later.
            m_Wizard.GetData(Of UpgradeFirmwareWizardData).FirmwareFile = m_FirmwareFile
            If m_FirmwareFile.FileStatus = FirmwareStatus.ValidFirmware Then
                Me.txtModelType.Text = m_FirmwareFile.ModelTemplate.ModelName
                Me.txtFirmwareVersion.Text = m_FirmwareFile.Version.ToString()
                Me.txtFirmwareSize.Text = String.Format("{0} bytes", m_FirmwareFile.FirmwareSize).ToString()
                Me.txtFileCrc.Text = "CRC check successful"
                Me.txtModelType.Text = m_FirmwareFile.ModelTemplate.ModelName
                Me.lblCrcStatus.Text = "OK"
                Me.lblCrcStatus.ForeColor = Color.Green
                ' Only the first selected device is compared. Its LON program ID, as a string, is
                ' the model type matched below.
                Dim deviceModelType As String = DirectCast(m_Wizard.GetData(Of UpgradeFirmwareWizardData).SelectedDevices(0), INetworkObject).GetService(Of ILonService).ProgramId.ToString()

                ' Select Case True runs the first Case whose condition is True.
                Select Case True
                    Case m_FirmwareFile.ModelTemplate.Type = DeviceTemplateType.Device
                        ' For device templates, the model type must equal the program ID ignoring
                        ' case, or else appear in the compatible list. For example, a file for
                        ' model A that lists B is accepted for a device whose program ID is B.
                        If String.Compare(m_FirmwareFile.ModelType, deviceModelType, True) = 0 Then
                            UpdateStatusReady("Firmware ready for download")
                            Return True
                        Else
                            ' Check compatible devices list
                            Dim isCompatible As Boolean = False
                            For Each modelType As String In m_FirmwareFile.FirmwareUpgradeComponent.CompatibleDeviceModelTypes
                                If modelType.Equals(deviceModelType, StringComparison.InvariantCultureIgnoreCase) Then
                                    isCompatible = True
                                    Exit For
                                End If
                            Next

                            If isCompatible Then
                                UpdateStatusReady("Firmware ready for download")
                                Return True
                            Else
                                UpdateStatusFault("Incompatible firmware for the current device")
                                Return False
                            End If
                        End If

                    Case m_FirmwareFile.ModelTemplate.Type = DeviceTemplateType.Extension
                        ' For extension templates, the decision is left to
                        ' FirmwareFile.IsSupportedForDownload.
                        If m_FirmwareFile.IsSupportedForDownload(deviceModelType) Then
                            UpdateStatusReady("Firmware ready for download")
                            Return True
                        Else
                            UpdateStatusFault("Unsupported firmware for the current device")
                            Return False
                        End If
                End Select
            End If
        Catch ex As FirmwareValidationException
            Me.txtOverall.Text = ex.Message
            Me.txtModelType.Text = ""
            Me.txtFileCrc.Text = ""
            Me.txtFirmwareVersion.Text = ""
            Me.txtFirmwareSize.Text = ""
            Me.lblOverallStatus.Text = "Fail"
            Me.lblOverallStatus.ForeColor = Color.Red
            Me.lblModelStatus.Text = ""
            Me.lblCrcStatus.Text = ""

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sets the model and overall labels to a green OK. The CRC label is set separately by
    ''' ValidateFileSelection.
    ''' </summary>
    Private Sub UpdateStatusReady(ByVal message As String)
        Me.lblModelStatus.Text = "OK"
        Me.lblModelStatus.ForeColor = Color.Green
        Me.txtOverall.Text = message
        Me.lblOverallStatus.Text = "OK"
        Me.lblOverallStatus.ForeColor = Color.Green
    End Sub

    ''' <summary>
    ''' Mirrors UpdateStatusReady with a red Fail. The CRC label keeps the OK set earlier, since the
    ''' file itself passed its CRC check.
    ''' </summary>
    Private Sub UpdateStatusFault(ByVal message As String)
        Me.lblModelStatus.Text = "Fail"
        Me.lblModelStatus.ForeColor = Color.Red
        Me.lblOverallStatus.Text = "Fail"
        Me.lblOverallStatus.ForeColor = Color.Red
        Me.txtOverall.Text = message
    End Sub
#End Region
End Class
End Namespace
