' Shows the final page of the firmware-upgrade wizard: one grid row per device result, a details
' dialog for each row, and a CSV export. The page implements IWizardPage, so the WizardManager
' assigned through Wizard drives it by calling ShowPage. ShowPage reads the shared
' UpgradeFirmwareWizardData, fills the grid, then finishes the wizard. The grid handler and the
' save button read that same data object back, either from each row's Tag or through the wizard.
Imports Braretix.Win.Wizard
Imports Braretix.Shared.Runtime
Imports System.Drawing
Imports System.ComponentModel

Namespace UIPlatforms.ShortStack.FirmwareUpgrade
    ' Rapport de la mise à jour
    Public Class Report
        Implements IWizardPage

        ''' <summary>
        ''' Assigned by the WizardManager through the Wizard property; ShowPage and the save handler
        ''' use it without a Nothing check, so it must be set before either runs.
        ''' </summary>
        Private m_Wizard As WizardManager
        Private m_PageMapIcon As System.Drawing.Image

        Public Property Wizard() As WizardManager Implements IWizardPage.Wizard
            Get
                Return m_Wizard
            End Get
            Set(ByVal value As WizardManager)
                m_Wizard = value
            End Set
        End Property

        ''' <summary>
        ''' Always True, so the wizard never skips this page.
        ''' </summary>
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
                Return "View upgrade report"
            End Get
        End Property

        Public ReadOnly Property PageDescription() As String Implements IWizardPage.PageDescription
            Get
                Return "View the result of the upgrade process"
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
        ''' Always True; going back is blocked in ShowPage through BlockControlButtons, not here.
        ''' </summary>
        Public Function CanChangePage(ByVal direction As Braretix.Win.Wizard.PageChangeDirection) As Boolean Implements Braretix.Win.Wizard.IWizardPage.CanChangePage
            Return True
        End Function

        Public Sub ShowPage() Implements IWizardPage.ShowPage
            For Each updateInfo As UpgradeFirmwareResults In m_Wizard.GetData(Of UpgradeFirmwareWizardData).DeviceUpdateInfo
                ' The values fill the grid's four columns in order, and the status icon is the
                ' imgObjects entry picked by DeviceStatus; "Details" lands in column index 3,
                ' which the click handler tests for.
                Dim rowIndex As Integer = dgView.Rows.Add(updateInfo.DevicePath, imgObjects.Images.Item(updateInfo.DeviceStatus), updateInfo.StatusDescription, "Details")
                dgView.Rows(rowIndex).Tag = updateInfo
            Next
            ' Finish runs only after every result has a row, so the report is complete when the
            ' wizard enters its finished state.
            m_Wizard.Finish()
            ' Cancel and Previous are blocked once the upgrade has run, so the user cannot step
            ' back into the update pages from the report.
            m_Wizard.BlockControlButtons(Braretix.Win.Wizard.ControlButtons.Cancel Or Braretix.Win.Wizard.ControlButtons.Previous)
        End Sub

        Private Sub dgView_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgView.CellContentClick
            ' RowIndex -1 is the header row, and column 3 is the "Details" column filled by
            ' ShowPage; clicks anywhere else are ignored.
            If e.ColumnIndex = 3 AndAlso e.RowIndex >= 0 Then
                ' Each row carries its own result, so a sorted grid opens the right device.
                Dim updateResult As UpgradeFirmwareResults = DirectCast(dgView.Rows(e.RowIndex).Tag, UpgradeFirmwareResults)
                ' The dialog is modal, and Using disposes it once ShowDialog returns.
                Using upgradeResults As UpgradeResultDisplay = New UpgradeResultDisplay
                    upgradeResults.UpgradeDeviceResult = updateResult
                    upgradeResults.ShowDialog()
                End Using
            End If
        End Sub


        Private Sub btnSaveFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveFile.Click
            Using sv As SaveFileDialog = New SaveFileDialog
                sv.Title = "Save File As"
                sv.Filter = "Csv Files (*.csv)|*.csv"
                ' Nothing is written when the user cancels the dialog.
                If sv.ShowDialog = Windows.Forms.DialogResult.OK Then
                    m_Wizard.GetData(Of UpgradeFirmwareWizardData).SaveUpgradeResultsToFile(sv.FileName)
                End If
            End Using
        End Sub

        Private Sub Report_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
            ' If the "Images" customizable property is defined for Report, its value is handed to
            ' imgObjects, replacing the status icons; otherwise the icons already held by
            ' imgObjects are used.
            If CustomizablePropertyManager.Exists(GetType(Report), "Images") Then
                CustomizablePropertyManager.InvokeMethod("ImageList", imgObjects, New Object() {CustomizablePropertyManager.GetPropertyValue(GetType(Report), "Images")})
            End If
        End Sub
    End Class
End Namespace
