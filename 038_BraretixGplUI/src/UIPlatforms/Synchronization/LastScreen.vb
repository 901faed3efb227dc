' The wizard's closing page: the wizard manager displays this control itself, and as soon as the
' page is shown it tells the manager to raise its close event on cancel and then finishes the
' wizard. Every gate it answers returns True, so it never stops itself from being shown, cancelled
' or left.
Imports Braretix.Win.Wizard
Namespace UIPlatforms.Synchronization
Public Class LastScreen
    Implements Braretix.Win.Wizard.IWizardPage
    Private m_Application As GplApplication

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Public ReadOnly Property CanBeShown() As Boolean Implements Braretix.Win.Wizard.IWizardPage.CanBeShown
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' The page is its own display control, so whatever the designer laid out on it is what the
    ''' wizard shows.
    ''' </summary>
    Public ReadOnly Property ControlToDisplay() As System.Windows.Forms.Control Implements Braretix.Win.Wizard.IWizardPage.ControlToDisplay
        Get
            Return Me
        End Get
    End Property
    Public ReadOnly Property MapDescription() As String Implements Braretix.Win.Wizard.IWizardPage.MapDescription
        Get
            Return "Finish"
        End Get
    End Property
    Public ReadOnly Property PageDescription() As String Implements Braretix.Win.Wizard.IWizardPage.PageDescription
        Get
            Return "Finished"
        End Get
    End Property
    ''' <summary>
    ''' No page image is supplied; the wizard receives Nothing.
    ''' </summary>
    Public ReadOnly Property PageImage() As System.Drawing.Image Implements Braretix.Win.Wizard.IWizardPage.PageImage
        Get
            Return Nothing
        End Get
    End Property
    Private m_PageMapIcon As Image

    ''' <summary>
    ''' Stays Nothing until a caller assigns an icon; the page only stores and returns it.
    ''' </summary>
    Public Property PageMapIcon() As System.Drawing.Image Implements Braretix.Win.Wizard.IWizardPage.PageMapIcon
        Get
            Return m_PageMapIcon
        End Get
        Set(ByVal Value As System.Drawing.Image)
            m_PageMapIcon = Value
        End Set
    End Property

    ''' <summary>
    ''' Must be assigned before ShowPage runs, since ShowPage calls into it without checking for
    ''' Nothing.
    ''' </summary>
    Private m_Wizard As WizardManager
    Public Property Wizard() As WizardManager Implements Braretix.Win.Wizard.IWizardPage.Wizard
        Get
            Return m_Wizard
        End Get
        Set(ByVal Value As WizardManager)
            m_Wizard = Value
        End Set
    End Property
    Public Property Application() As GplApplication
        Get
            Return m_Application
        End Get
        Set(ByVal Value As GplApplication)
            m_Application = Value
        End Set
    End Property

    Public Sub ShowPage() Implements Braretix.Win.Wizard.IWizardPage.ShowPage
        ' The flag is set before Finish is called so it is already in place during that call.
        m_Wizard.RaiseCloseEventOnCancel = True
        m_Wizard.Finish()
    End Sub
    Public Function CanCancel() As Boolean Implements Braretix.Win.Wizard.IWizardPage.CanCancel
        Return True
    End Function
    Public Function CanChangePage(ByVal direction As PageChangeDirection) As Boolean Implements Braretix.Win.Wizard.IWizardPage.CanChangePage
        Return True
    End Function
End Class
End Namespace
