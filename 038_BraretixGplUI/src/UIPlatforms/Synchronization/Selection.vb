Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Network.Data
Imports Braretix.Gpl.UI.Utils
Imports Braretix.Shared.Runtime
Imports Braretix.Win.Wizard
Imports Braretix.Win.Controls

Namespace UIPlatforms.Synchronization

''' <summary>
''' Selection is the first page used in a synchronization process. It allows the user to specify the
''' Synchronization mode as well as the synchronization options.
''' </summary>
Public Class Selection
    Inherits UserControl
    Implements IWizardPage

#Region "IWizardPage"

    ''' <summary>
    ''' Returns False once ShowPage has run, so the wizard is told not to show this page again after
    ''' the first time.
    ''' </summary>
    Public ReadOnly Property CanBeShown As Boolean Implements IWizardPage.CanBeShown
        Get
            Return (Not m_SelectionDone)
        End Get
    End Property
    Public ReadOnly Property ControlToDisplay As System.Windows.Forms.Control Implements Braretix.Win.Wizard.IWizardPage.ControlToDisplay
        Get
            Return Me
        End Get
    End Property
    Public ReadOnly Property MapDescription As String Implements Braretix.Win.Wizard.IWizardPage.MapDescription
        Get
            Return "Selection"
        End Get
    End Property
    Public ReadOnly Property PageDescription As String Implements Braretix.Win.Wizard.IWizardPage.PageDescription
        Get
            Return "Select the components you want to synchronize"
        End Get
    End Property
    Public ReadOnly Property PageImage As System.Drawing.Image Implements Braretix.Win.Wizard.IWizardPage.PageImage
        Get
            Return Nothing
        End Get
    End Property
    Private m_PageMapIcon As Image
    Public Property PageMapIcon As Image Implements IWizardPage.PageMapIcon
        Get
            Return m_PageMapIcon
        End Get
        Set(value As Image)
            m_PageMapIcon = value
        End Set
    End Property
    Private m_Wizard As WizardManager
    Public Property Wizard As WizardManager Implements IWizardPage.Wizard
        Get
            Return m_Wizard
        End Get
        Set(value As WizardManager)
            m_Wizard = value
        End Set
    End Property
#End Region

    Private m_Application As GplApplication

    ''' <summary>
    ''' Returns or sets the application used by the page
    ''' </summary>
    Public Property Application As GplApplication
        Get
            Return m_Application
        End Get
        Set(value As GplApplication)
            m_Application = value
        End Set
    End Property

    ''' <summary>
    ''' Indicates if the selection has already been initialized
    ''' </summary>
    Private m_SelectionDone As Boolean

    ''' <summary>
    ''' Prepares the page to be shown
    ''' </summary>
    Public Sub ShowPage() Implements IWizardPage.ShowPage
        'Set the SynchronizationDirection to download
        'this is needed in case the select device dialog was needed
        With Wizard.GetData(Of WizardData)
            ' Reset to Download on every call. This must happen before SelectDevice runs, and it
            ' matches rbDownload, which the designer checks by default.
            .SynchronizationDirection = SynchronizationDirection.DownloadToDevice 'This member needs to be set before calling the SelectDevice page
            ' A new temporary manager is created on every call. Only the first call builds
            ' checkboxes from it, because of the m_SelectionDone check below.
            m_TempManager = .SynchronizationManagerCreator.CreateSynchronizationManager(Application.DevicePlatform)
            ' The CompileCode parameter is marked Both so that LoadParameters keeps it for either
            ' direction.
            If Not m_TempManager.ManagesProjectCompilation Then m_TempManager.Parameters.Add(New SynchronizationParameter("CompileCode", "Compile code and send it to device", True, SynchronizationParameterOption.Both))
        End With

        'Init the parameters
        If Not m_SelectionDone Then LoadParameters()
        ' Later calls skip LoadParameters, so the option checkboxes built on the first visit stay
        ' in place.
        m_SelectionDone = True
    End Sub

    Private Sub Selection_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' With no device online, single-device sync is impossible, so only the multiple-device
        ' options stay visible. m_ManualChange is raised around the Checked change so
        ' SynchronizationModeChanged does not open the device dialog while the page loads.
        If Not Application.DevicePlatform.DeviceIsOnline Then
            m_ManualChange = True
            rbDownload.Visible = False
            rbUpload.Visible = False
            rbDownloadMultiple.Checked = True
            m_ManualChange = False
        End If

        ' A separate manager is created here only to ask whether it supports uploads.
        ' m_TempManager is not used for this.
        If Not Wizard.GetData(Of WizardData).SynchronizationManagerCreator.CreateSynchronizationManager(Application.DevicePlatform).SupportsUploadOperations Then
            rbUpload.Visible = False
            rbUploadMultiple.Visible = False
        End If

        'resize the group box to suit the texts lenght
        grpSyncMode.Size = grpSyncMode.GetPreferredSize(Size.Empty)

    End Sub

    Public Function CanCancel() As Boolean Implements IWizardPage.CanCancel
        ' Cancelling always ends the wizard and never refuses.
        m_Wizard.Finish()
        Return True
    End Function
    Public Function CanChangePage(direction As PageChangeDirection) As Boolean Implements IWizardPage.CanChangePage
        Dim canMove As Boolean = True
        ' Only moving forward is validated. Previous is always allowed, and the selection is kept
        ' for when the user comes back.
        If direction = PageChangeDirection.Forward Then
            Dim data = m_Wizard.GetData(Of WizardData)
            If rbDownloadMultiple.Checked Then
                ' Nothing here means the device dialog was cancelled before any valid selection
                ' was made.
                If m_SelectedDevices Is Nothing OrElse m_SelectedDevices.Count = 0 Then
                    canMove = False
                    MessageBox.Show("At least one device must be selected to synchronize to multiple devices.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                ElseIf MessageBox.Show("Downloading to multiple devices will overwrite any existing data in the selected controllers." & Environment.NewLine & "Are you sure you want to continue?", ApplicationInformation.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.No Then
                    canMove = False
                Else
                    m_Wizard.GetData(Of WizardData).SelectedDevices = m_SelectedDevices
                End If
            ElseIf rbUploadMultiple.Checked Then
                If m_SelectedDevices Is Nothing OrElse m_SelectedDevices.Count = 0 Then
                    canMove = False
                    MessageBox.Show("At least one device must be selected to synchronize to multiple devices.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Else
                    m_Wizard.GetData(Of WizardData).SelectedDevices = m_SelectedDevices
                End If
            Else
                ' Single-device modes clear any earlier multiple selection so that later pages do
                ' not use it.
                m_Wizard.GetData(Of WizardData).SelectedDevices = Nothing
            End If
        End If
        Return canMove
    End Function

    'The dialog will check if there are valid devices in the list m_SelectedDevices
    Private m_SelectedDevices As List(Of IDevice)
    Private m_ValidDevicesSelected As Boolean

    ''' <summary>
    ''' Indicates if a manual change occured or if it is the program calling
    ''' CheckedChanged automatically because of an optic change
    ''' </summary>
    Private m_ManualChange As Boolean

    ''' <summary>
    ''' Handles the checked change event on the sync mode radio buttons
    ''' </summary>
    Private Sub SynchronizationModeChanged(sender As Object, e As EventArgs) Handles rbDownloadMultiple.CheckedChanged, rbDownload.CheckedChanged, rbUploadMultiple.CheckedChanged, rbUpload.CheckedChanged
        ' rbDownload.Checked is set in InitializeComponent, which raises this event before Wizard
        ' is assigned.
        If m_Wizard Is Nothing Then Return

        ' The multiple-device buttons sit in their own panels, so Windows Forms does not uncheck
        ' them against the others. Unchecking the other buttons raises this handler again for each
        ' of them, so LoadParameters may run several times for one click.
        EnsureSynchronizeModeIsUnique(CType(sender, System.Windows.Forms.RadioButton))

        With m_Wizard.GetData(Of WizardData)
            If rbDownload.Checked OrElse rbDownloadMultiple.Checked Then
                .SynchronizationDirection = SynchronizationDirection.DownloadToDevice
            Else
                .SynchronizationDirection = SynchronizationDirection.UploadFromDevice
            End If
        End With

        ' Rebuilds the option checkboxes for the direction just chosen.
        LoadParameters()

        'Set the other UI items (Select devices for upload/multi download)
        lnkSelectDevices.Visible = Me.rbDownloadMultiple.Checked
        lnkSelectDeviceMultipleUpload.Visible = Me.rbUploadMultiple.Checked

        'This "if" is a flag that indicates a manual change
        If m_ManualChange Then Return

        'If some valid devices are still in the listview prevent the dialog from popping
        'This will occur if the user comes back from a Previous Page
        If m_ValidDevicesSelected Then Return

        'If the sync mode is multiple then the dialog will appear otherwise the function just returns
        'This is dissociated from the "manual change" flag because the dialog is also called when
        'the user clicks on one of the radio buttons after selecting another option
        If sender Is rbDownloadMultiple AndAlso rbDownloadMultiple.Checked _
        OrElse sender Is rbUploadMultiple AndAlso rbUploadMultiple.Checked Then
            ' Only the button that became checked opens the dialog. The events raised for buttons
            ' being unchecked do not.
            SelectDevices()
        End If
    End Sub

    ''' <summary>
    ''' When a radio button in a group panel is checked, we want to uncheck all the other options.
    ''' </summary>
    Private Sub EnsureSynchronizeModeIsUnique(rbSender As System.Windows.Forms.RadioButton)
        ' An unchecked sender needs nothing done. This also stops the nested events from
        ' unchecking buttons again.
        If Not rbSender.Checked Then Return

        For Each rb In {rbDownload, rbUpload, rbDownloadMultiple, rbUploadMultiple}
            If rb IsNot rbSender Then rb.Checked = False
        Next
    End Sub

    ''' <summary>
    ''' Handles the click event on the Select Device LinkLabels.
    ''' </summary>
    Private Sub lnkSelectDevices_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkSelectDevices.LinkClicked, lnkSelectDeviceMultipleUpload.LinkClicked
        SelectDevices()
    End Sub

    ''' <summary>
    ''' Selects the devices to which the change will be synchronized
    ''' </summary>
    Private Sub SelectDevices()
        'If the list is reset then we have no selected devices
        If Not m_ValidDevicesSelected Then
            ' A fresh selection starts with the current device when it is online.
            m_SelectedDevices = New List(Of IDevice)
            If m_Application.DevicePlatform.DeviceIsOnline Then
                m_SelectedDevices.Add(m_Application.DevicePlatform.Device)
            End If
        End If

        'Call the dialog and implicitly pass the sync mode and the selected devices
        Using dialog As New SelectDeviceMultiple
            dialog.Application = m_Application
            dialog.AllowMultipleSelection = True
            dialog.SelectedDevices = m_SelectedDevices
            If dialog.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                ' OK replaces the list. Cancel keeps an earlier valid selection, and clears the
                ' list only when there was none.
                m_SelectedDevices = dialog.SelectedDevices
            ElseIf Not m_ValidDevicesSelected Then
                'If the list is cancelled then we have none selected
                m_SelectedDevices = Nothing
            End If
        End Using

        'Check if the list has valid devices
        If m_SelectedDevices IsNot Nothing AndAlso m_SelectedDevices.Count >= 1 Then
            m_ValidDevicesSelected = True
        Else
            m_ValidDevicesSelected = False
        End If
    End Sub

    'The list of options
    Private m_OptionCheckBoxes As New List(Of CheckBox)

    'The temp manager is used to load the parameters and adapt the UI
    'Because the real manager is only created after the wizard is 
    'finished
    Private m_TempManager As SynchronizationManager

    ''' <summary>
    ''' Loads the parameters and initializes the UI to allow the user to modify them
    ''' </summary>
    Private Sub LoadParameters()
        ' Does nothing until ShowPage has created m_TempManager.
        If m_TempManager Is Nothing Then Return

        'Clear the parameters (in case another mode was selected and then reselected)
        m_Wizard.GetData(Of WizardData).SynchronizationParameters.Clear()

        For Each param In m_TempManager.Parameters
            'Get the parameters to load
            If (param.Direction And m_Wizard.GetData(Of WizardData).SynchronizationDirection) <> m_Wizard.GetData(Of WizardData).SynchronizationDirection Then
                Continue For
            End If

            'This parameter is not part of the wizard but is always needed
            If String.Equals(param.Name, "CompileCode", StringComparison.InvariantCultureIgnoreCase) Then
                ' CompileCode is forced on for Download and off for Upload each time this runs, so
                ' an earlier user choice is overwritten.
                param.Value = (m_Wizard.GetData(Of WizardData).SynchronizationDirection = SynchronizationDirection.DownloadToDevice)
            End If

            'Add parameter
            m_Wizard.GetData(Of WizardData).SynchronizationParameters.Add(param)
        Next

        'Unbind the parameters change event
        For Each cb As CheckBox In m_OptionCheckBoxes
            ' The handlers are removed before the checkboxes are discarded, so old parameters stop
            ' updating checkboxes that are gone.
            RemoveHandler CType(cb.Tag, SynchronizationParameter).ParameterChanged, AddressOf OnParameterChanged
            RemoveHandler cb.CheckedChanged, AddressOf OnParameterCheckBoxCheckedChanged
        Next

        Try
            'Create the special options
            LayoutLogic.SuspendLayout(Me)

            'CheckBox for update / verify config
            pnlOptions.Controls.Clear()
            m_OptionCheckBoxes.Clear()
            ' The vertical offset for stacking checkboxes. For example, with a height of 17 the
            ' checkboxes get tops of 8, 25 and 42.
            Dim checkBoxTop = 8
            For Each param In m_Wizard.GetData(Of WizardData).SynchronizationParameters

                Dim cb As New CheckBox
                cb.Text = param.DisplayText
                cb.AutoSize = True
                cb.TextAlign = ContentAlignment.MiddleLeft
                cb.Left = 16
                cb.Top = checkBoxTop
                ' Value must be convertible to Boolean, or CBool throws.
                cb.Checked = CBool(param.Value)
                cb.Enabled = param.Effective
                ' Both event handlers rely on Tag holding the SynchronizationParameter.
                cb.Tag = param  'link the parameter to the checkbox

                'Bind the events so the checkbox checked and enabled property will change accordingly
                'checked changed will permit to propagate the changed check state
                AddHandler param.ParameterChanged, AddressOf OnParameterChanged
                ' The handler is attached after Checked is set, so the initial value is not
                ' written back to the parameter.
                AddHandler cb.CheckedChanged, AddressOf OnParameterCheckBoxCheckedChanged

                checkBoxTop = checkBoxTop + cb.Height   'increase the offset
                pnlOptions.Controls.Add(cb)
                m_OptionCheckBoxes.Add(cb)
            Next

            If m_OptionCheckBoxes.Count > 0 Then
                ' The panel ends 32 pixels below the last checkbox. For example, a bottom of 59
                ' gives a height of 91.
                pnlOptions.Height = m_OptionCheckBoxes(m_OptionCheckBoxes.Count - 1).Bottom + 16
                pnlOptions.Height += 16
            End If
        Finally
            ' Layout resumes even if building a checkbox throws.
            LayoutLogic.ResumeLayout(Me)
        End Try
    End Sub

    ''' <summary>
    ''' Handles the check state change of a checkbox
    ''' </summary>
    ''' <param name="sender">The checkbox fired by the event</param>
    ''' <param name="e">The event arguments</param>
    Private Sub OnParameterCheckBoxCheckedChanged(sender As Object, e As EventArgs)
        Dim cb As CheckBox = CType(sender, CheckBox)
        ' Setting Value may raise ParameterChanged. OnParameterChanged only writes back when the
        ' values differ, which stops the loop.
        CType(cb.Tag, SynchronizationParameter).Value = cb.Checked
    End Sub

    ''' <summary>
    ''' Handles the check state and enabled state change of the parameter
    ''' </summary>
    ''' <param name="sender">The parameter that has changed</param>
    ''' <param name="e">The event arguments</param>
    ''' <remarks>This callback will change the check box state accordingly</remarks>
    Private Sub OnParameterChanged(sender As Object, e As EventArgs)
        ' The checkbox is found by reference. Parameters without a checkbox are ignored.
        Dim cb = m_OptionCheckBoxes.FirstOrDefault(Function(c) c.Tag Is sender)
        If cb IsNot Nothing Then
            'Set the checked and enabled state variables to the appropriate value
            'Note that the comparison cb.Checked <> c.Tag does not work as c.Tag is an object (we need a cast)
            If cb.Checked <> CType(cb.Tag, SynchronizationParameter).Value Then cb.Checked = CBool(CType(cb.Tag, SynchronizationParameter).Value)
            If cb.Enabled <> CType(cb.Tag, SynchronizationParameter).Effective Then cb.Enabled = CType(cb.Tag, SynchronizationParameter).Effective
        End If
    End Sub

End Class
End Namespace
