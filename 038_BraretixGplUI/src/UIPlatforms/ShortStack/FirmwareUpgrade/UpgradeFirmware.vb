' Hosts the firmware-upgrade wizard in a form. On load it puts one new UpgradeFirmwareWizardData
' into the wizard as shared data, then adds device selection, file selection, update, validation
' and report pages in that order. Closing the form cancels the wizard, and the wizard's AfterClose
' closes the form; a flag keeps these two paths from calling each other again.
Imports Braretix.Win.Wizard
Imports Braretix.Win.Forms
Imports Braretix.Shared.Runtime

Namespace UIPlatforms.ShortStack.FirmwareUpgrade

    Public Class UpgradeFirmware
        ''' <summary>
        ''' Set by the AfterClose handler before it calls Close, so the FormClosing raised by that
        ''' Close does not cancel the wizard a second time.
        ''' </summary>
        Private m_IsClosing As Boolean
        Private m_Application As GplApplication

        Public Property Application As GplApplication
            Get
                Return m_Application
            End Get
            Set(ByVal value As GplApplication)
                m_Application = value
            End Set
        End Property

        Private Sub UpgradeFirmware_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
            HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath()
            Me.Text = "Firmware Upgrade"
            Me.wmUpgradeFirmware.Title = "Firmware Upgrade"
            ' Every page then shares this single data object through GetData(Of
            ' UpgradeFirmwareWizardData); Report reads its results from it.
            Me.wmUpgradeFirmware.SetData(Of UpgradeFirmwareWizardData)(New UpgradeFirmwareWizardData)
            'Construction du wizard 
            ' Sélection du device
            Dim wizardFirstPage As DeviceSelection = New DeviceSelection
            wizardFirstPage.Application = Me.Application
            ' Sélection du firmware
            Dim fileSelectionPage As FileSelection = New FileSelection
            fileSelectionPage.Application = Me.Application
            ' Mise à jour du firmware
            Dim deviceUpdatePage As DeviceUpdate = New DeviceUpdate
            deviceUpdatePage.Application = Me.Application
            ' Validation de la mise à jour du firmware
            Dim deviceValidationPage As DeviceValidation = New DeviceValidation
            deviceValidationPage.Application = Me.Application
            ' Rapport sur la mise à jour
            Dim UpgradeResultsPage As Report = New Report

            ' The order of AddPage calls sets the page sequence, from device selection through to
            ' the report.
            Me.wmUpgradeFirmware.AddPage(wizardFirstPage)
            Me.wmUpgradeFirmware.AddPage(fileSelectionPage)
            Me.wmUpgradeFirmware.AddPage(deviceUpdatePage)
            Me.wmUpgradeFirmware.AddPage(deviceValidationPage)
            Me.wmUpgradeFirmware.AddPage(UpgradeResultsPage)


        End Sub

        Private Sub MainForm_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
            ' A close started by the user goes through the wizard's Cancel.
            If Not m_IsClosing Then
                Me.wmUpgradeFirmware.Cancel()
            End If
        End Sub

        Private Sub m_Wizard_AfterClose(ByVal sender As Object, ByVal e As System.EventArgs) Handles wmUpgradeFirmware.AfterClose
            m_IsClosing = True
            Me.Close()
        End Sub
    End Class

End Namespace
