' A wizard page where the user picks between creating an Excel file and translating a project. The
' choice is written into the wizard's shared WizardData as IsTranslateProject. Each radio change
' also clears that data and redraws the wizard map, since the later pages depend on the choice.
' The page stops being offered once the data reports SelectionClosed. Its first ShowPage call
' resets the flag to False, and later calls leave the user's pick alone.
Imports Braretix.Win.Wizard

Public Class FirstScreenPage
    Implements IWizardPage

    Private m_Wizard As WizardManager
    ''' <summary>
    ''' Stays False until the first ShowPage, so only that call applies the default choice.
    ''' </summary>
    Private m_SelectionDone As Boolean = False
    Private m_PageMapIcon As System.Drawing.Image

    Public Sub New()
        InitializeComponent()
    End Sub

    Public ReadOnly Property CanBeShown() As Boolean Implements Braretix.Win.Wizard.IWizardPage.CanBeShown
        Get
            ' Asked by the wizard before it shows the page, so the page is skipped once
            ' WizardData.SelectionClosed is True.
            Return Not Wizard.GetData(Of WizardData)().SelectionClosed
        End Get
    End Property

    Public ReadOnly Property ControlToDisplay() As System.Windows.Forms.Control Implements Braretix.Win.Wizard.IWizardPage.ControlToDisplay
        Get
            Return Me
        End Get
    End Property

    Public ReadOnly Property MapDescription() As String Implements Braretix.Win.Wizard.IWizardPage.MapDescription
        Get
            Return "Options"
        End Get
    End Property

    Public ReadOnly Property PageDescription() As String Implements Braretix.Win.Wizard.IWizardPage.PageDescription
        Get
            Return "Select action"
        End Get
    End Property

    Public ReadOnly Property PageImage() As System.Drawing.Image Implements Braretix.Win.Wizard.IWizardPage.PageImage
        Get
            Return Nothing
        End Get
    End Property

    Public Property PageMapIcon() As System.Drawing.Image Implements Braretix.Win.Wizard.IWizardPage.PageMapIcon
        Get
            Return m_PageMapIcon
        End Get
        Set(ByVal value As System.Drawing.Image)
            m_PageMapIcon = value
        End Set
    End Property

    Public Property Wizard() As Braretix.Win.Wizard.WizardManager Implements Braretix.Win.Wizard.IWizardPage.Wizard
        Get
            Return m_Wizard
        End Get
        Set(ByVal Value As Braretix.Win.Wizard.WizardManager)
            m_Wizard = Value
        End Set
    End Property

    Public Sub ShowPage() Implements Braretix.Win.Wizard.IWizardPage.ShowPage
        Me.FindForm.Update()
        EnableButtons()
        ' Later visits keep the current choice. Resetting it on every visit would undo a choice
        ' made earlier.
        If (Not m_SelectionDone) Then
            Wizard.GetData(Of WizardData)().IsTranslateProject = False
        End If
        m_SelectionDone = True
    End Sub

    Public Function CanCancel() As Boolean Implements Braretix.Win.Wizard.IWizardPage.CanCancel
        ' The wizard should quit
        m_Wizard.Finish()
        Return True
    End Function

    Public Function CanChangePage(ByVal direction As Braretix.Win.Wizard.PageChangeDirection) As Boolean Implements Braretix.Win.Wizard.IWizardPage.CanChangePage
        Return True
    End Function

    Private Sub EnableButtons()
        ' Skips the update while the page is not yet attached to a wizard.
        If (Wizard IsNot Nothing) Then
            Dim Data As WizardData = Wizard.GetData(Of WizardData)()

            ' The flags are combined with Or, so Cancel and Next are unblocked in one call and
            ' Next is always available here.
            Wizard.UnblockControlButtons(ControlButtons.Cancel Or ControlButtons.Next)
        End If
    End Sub

    ''' <summary>
    ''' Runs again whenever the page is shown or hidden, so the button state is restored whenever
    ''' the wizard swaps pages.
    ''' </summary>
    Private Sub SelectionPage_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        EnableButtons()
    End Sub

    Private Sub RadioButtonCreateExcelFile_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButtonCreateExcelFile.CheckedChanged
        ' Does nothing until Wizard has been assigned, so a check change before then leaves the
        ' data alone.
        If (m_Wizard IsNot Nothing) Then
            Wizard.GetData(Of WizardData)().IsTranslateProject = False
            ' Clears the data gathered for the earlier choice, and UpdateMap then redraws the map
            ' for the new one.
            Wizard.GetData(Of WizardData)().ClearData()
            Wizard.UpdateMap()
        End If

    End Sub

    Private Sub RadioButtonTranslateGfxProject_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButtonTranslateGfxProject.CheckedChanged
        If (m_Wizard IsNot Nothing) Then
            ' Same sequence as the Excel option, but sets IsTranslateProject to True.
            Wizard.GetData(Of WizardData)().IsTranslateProject = True
            Wizard.GetData(Of WizardData)().ClearData()
            Wizard.UpdateMap()
        End If

    End Sub
End Class
