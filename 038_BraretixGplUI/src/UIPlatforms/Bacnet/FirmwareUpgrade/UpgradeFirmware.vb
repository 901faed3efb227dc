' Hosts a firmware upgrade wizard in a form: on load it gives the wizard a new
' UpgradeFirmwareWizardData object and adds five pages in a fixed order, passing the Application
' to all but the last. Closing the form cancels the wizard, and the wizard's AfterClose closes the
' form, with a flag keeping the two paths from triggering each other.
Imports System.Windows.Forms
Imports Braretix.Win.Wizard

Namespace UIPlatforms.Bacnet.FirmwareUpgrade
  Public Class UpgradeFirmware

    ''' <summary>
    ''' Set only in the AfterClose handler, so FormClosing can tell a close started by the wizard
    ''' from one started by the user.
    ''' </summary>
    Private m_IsClosing As Boolean
    Private m_Application As GplApplication

    Public Property Application() As GplApplication
      Get
        Return m_Application
      End Get
      Set
        m_Application = Value
      End Set
    End Property


    Private Sub UpgradeFirmware_Load(sender As Object, e As EventArgs) Handles Me.Load
      'HelpProvider
      HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath()

      Me.Text = "Firmware Upgrade"

      wmUpgradeFirmware.Title = "Firmware Upgrade"
      wmUpgradeFirmware.SetData(Of UpgradeFirmwareWizardData)(New UpgradeFirmwareWizardData())

      'Add all the pages
      Dim deviceSelectionPage As DeviceSelection = New DeviceSelection()
      deviceSelectionPage.Application = Application

      Dim fileSelectionPage As FileSelection = New FileSelection()
      fileSelectionPage.Application = Application

      Dim deviceUpdatePage As DeviceUpdate = New DeviceUpdate()
      deviceUpdatePage.Application = Application

      Dim deviceValidationPage As DeviceValidation = New DeviceValidation()
      deviceValidationPage.Application = Application

      Dim devicePropertiesPage As Report = New Report()

      wmUpgradeFirmware.AddPage(deviceSelectionPage)
      wmUpgradeFirmware.AddPage(fileSelectionPage)
      wmUpgradeFirmware.AddPage(deviceUpdatePage)
      wmUpgradeFirmware.AddPage(deviceValidationPage)
      wmUpgradeFirmware.AddPage(devicePropertiesPage)
    End Sub

    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

      'terminate the wizard
      If Not m_IsClosing Then
        wmUpgradeFirmware.Cancel()
      End If
    End Sub
    Private Sub m_Wizard_AfterClose(sender As Object, e As EventArgs) Handles wmUpgradeFirmware.AfterClose
      ' Set before Close so the FormClosing handler skips Cancel on a wizard that has already
      ' closed.
      m_IsClosing = True
      'close the form
      Me.Close()
    End Sub

  End Class
End Namespace
