' Shows the final page of a firmware-upgrade wizard. When the wizard calls ShowPage, the page
' reads the shared UpgradeFirmwareWizardData, adds one grid row per device result and stores that
' result object in the row's Tag. Clicking a row's details link opens a dialog for that row's
' result, and the save button writes all results to a CSV file through the same shared data.
' ShowPage then finishes the wizard and blocks backward and forward navigation, making this the
' terminal page.
Imports System.Drawing
Imports Braretix.Network.Data
Imports Braretix.Win.Wizard

Namespace UIPlatforms.Bacnet.FirmwareUpgrade
  ''' <summary>
  ''' Last wizard page, listing each device's upgrade result with a link to its details.
  ''' </summary>
  Public Class Report
    Implements IWizardPage

#Region "Members"
    ''' <summary>
    ''' Assigned by the wizard through the Wizard property; ShowPage and the save handler both read
    ''' data through it, so it must be set before either runs.
    ''' </summary>
    Private m_Wizard As WizardManager
    Private m_PageMapIcon As Image
#End Region

#Region "Events Handlers"
    ''' <summary>
    ''' Column index 3 is the "Details" link column, the last value added per row in ShowPage; a
    ''' negative RowIndex is a header click and is ignored.
    ''' </summary>
    Private Sub dgView_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgView.CellContentClick
      'If the clicked on a details link
      If (e.ColumnIndex = 3) AndAlso (e.RowIndex >= 0) Then
        ' Each row carries its own result in its Tag, so the grid order does not matter.
        Dim DeviceInfo As UpgradeFirmwareResults = DirectCast(dgView.Rows(e.RowIndex).Tag, UpgradeFirmwareResults)
        ' The Using block disposes the modal dialog once the user closes it.
        Using resultDialog As New UpgradeResultDisplay
          resultDialog.UpgradeDeviceResult = DeviceInfo
          resultDialog.ShowDialog()
        End Using
      End If
    End Sub

    Private Sub btnSaveFile_Click(sender As Object, e As EventArgs) Handles btnSaveFile.Click
      Using sfdSaveData As New SaveFileDialog()
        sfdSaveData.Title = "Save File As"
        sfdSaveData.Filter = "Csv Files (*.csv)|*.csv"
        ' Nothing is written if the user cancels the dialog.
        If sfdSaveData.ShowDialog() = DialogResult.OK Then
          ' Saves the wizard's full result list rather than reading back the grid cells.
          m_Wizard.GetData(Of UpgradeFirmwareWizardData)().SaveUpgradeResultsToFile(sfdSaveData.FileName)
        End If
      End Using
    End Sub

    Private Sub Report_Load(sender As Object, e As EventArgs) Handles MyBase.Load
      'Define the icons to use
      If Braretix.Shared.Runtime.CustomizablePropertyManager.Exists(GetType(Report), "Images") Then
        ' When a customized "Images" value is registered for this page type, the manager applies
        ' it to imgObjects, which changes the status icons ShowPage picks.
        Braretix.Shared.Runtime.CustomizablePropertyManager.InvokeMethod("ImageList", imgObjects, Braretix.Shared.Runtime.CustomizablePropertyManager.GetPropertyValue(GetType(Report), "Images"))
      End If
    End Sub

#End Region

#Region "IWizardPage Implementation"
    Public Property Wizard() As WizardManager Implements IWizardPage.Wizard
      Get
        Return m_Wizard
      End Get
      Set(value As WizardManager)
        m_Wizard = value
      End Set
    End Property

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

    Public ReadOnly Property MapDescription As String Implements IWizardPage.MapDescription
      Get
        Return "View upgrade report"
      End Get
    End Property

    Public ReadOnly Property PageDescription As String Implements IWizardPage.PageDescription
      Get
        Return "View the result of the upgrade process"
      End Get
    End Property

    Public ReadOnly Property PageImage As Image Implements IWizardPage.PageImage
      Get
        Return Nothing
      End Get
    End Property

    Public Property PageMapIcon() As Image Implements IWizardPage.PageMapIcon
      Get
        Return m_PageMapIcon
      End Get
      Set(value As Image)
        m_PageMapIcon = value
      End Set
    End Property

#End Region


#Region "IWizardPage Implementation"
    Public Function CanCancel() As Boolean Implements IWizardPage.CanCancel
      Return True
    End Function

    ''' <summary>
    ''' Always allows page changes here; navigation is instead restricted by ShowPage through
    ''' BlockControlButtons.
    ''' </summary>
    Public Function CanChangePage(direction As PageChangeDirection) As Boolean Implements IWizardPage.CanChangePage
      Return True
    End Function

    ''' <summary>
    ''' Initialize the given page.
    ''' </summary>
    Public Sub ShowPage() Implements IWizardPage.ShowPage

      For Each UpdateResult As UpgradeFirmwareResults In m_Wizard.GetData(Of UpgradeFirmwareWizardData)().DeviceUpdateInfo
        'Add the device information in the grid view
        Dim RowIndex As Integer = dgView.Rows.Add(UpdateResult.DevicePath, imgObjects.Images(CInt(UpdateResult.DeviceStatus)), UpdateResult.StatusDescription, "Details")
        dgView.Rows(RowIndex).Tag = UpdateResult
      Next

      'Block the wizard
      m_Wizard.Finish()
      ' The two flags are combined with Or, so both Next and Previous are blocked after the wizard
      ' is finished.
      m_Wizard.BlockControlButtons(ControlButtons.Next Or ControlButtons.Previous)

    End Sub


#End Region
  End Class
End Namespace
