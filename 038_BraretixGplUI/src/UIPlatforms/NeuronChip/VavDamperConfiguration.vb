' Shows a modal dialog for editing a NeuronChip VAV damper resource and sending the result to the
' device. The caller must set Resource and UIPlatform before showing it, because Load reads the
' resource straight away. Load binds the resource to objPanel, listens for external damper
' changes, and applies the screen rules. OK saves the panel, starts device configuration and flags
' the project as changed. Closing cancels the panel and drops the listener.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.NeuronChip


Namespace UIPlatforms.NeuronChip
Public Class VavDamperConfiguration

    ''' <summary>
    ''' Load and FormClosed dereference this without a null check, so it has to be assigned before
    ''' the form is shown.
    ''' </summary>
    Private m_Resource As NeuronChipVavDamperResource
    Private m_UIPlatform As NeuronChipUIPlatform

    Public Sub New()

        ' This section is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Property Resource() As NeuronChipVavDamperResource
        Get
            Return m_Resource
        End Get
        Set(ByVal value As NeuronChipVavDamperResource)
            m_Resource = value
        End Set
    End Property

    Public Property UIPlatform() As NeuronChipUIPlatform
        Get
            Return m_UIPlatform
        End Get
        Set(ByVal value As NeuronChipUIPlatform)
            m_UIPlatform = value
        End Set
    End Property

#Region "Form Functions"

    Private Sub VavDamperConfiguration_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load

        Me.HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath
        ' This is paired with the RemoveHandler in FormClosed, so the resource stops calling back
        ' into the form once it has closed.
        AddHandler m_Resource.ExternalDamper.RootFieldNode.ValueChanged, AddressOf OnDamperTypeChanged
        Me.objPanel.ObjectToBind = Me.m_Resource

        InitializeScreen()

    End Sub

    Private Sub VavDamperConfiguration_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        ' This runs on every close path, after both OK and Cancel.
        objPanel.Cancel()
        RemoveHandler m_Resource.ExternalDamper.RootFieldNode.ValueChanged, AddressOf OnDamperTypeChanged

    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click

        ' If the panel reports an error, the click does nothing and the dialog stays open.
        If Not objPanel.IsInError Then

            Try

                Cursor = Cursors.WaitCursor

                objPanel.Save()

                ' The resource is configured against its own DevicePlatform. The form closes right
                ' after this call returns.
                m_Resource.ConfigureDeviceAsync(m_Resource.DevicePlatform)
                m_UIPlatform.Application.ProjectManager.Project.NotifyProjectChanged()

                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()

            Catch ex As InvalidConfigurationException

                ' Configuration errors show their own message as is. Any other exception's message
                ' is inserted, after a line break, into the general configuration-error text. In
                ' both cases Close is skipped and the dialog stays open.
                System.Windows.Forms.MessageBox.Show(ex.Message, [Shared].Runtime.ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)

            Catch ex As System.Exception

                System.Windows.Forms.MessageBox.Show(String.Format(My.Resources.UI_Strings.General_ConfigurationErrorOccured,
                                                       vbCrLf & ex.Message), [Shared].Runtime.ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)

            Finally

                ' The cursor is restored whether the save succeeded or failed.
                Cursor = Cursors.Default

            End Try

        End If

    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click

        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()

    End Sub

#End Region

    Private Sub OnDamperTypeChanged(ByVal sender As Object, ByVal e As EventArgs)

        ' This re-applies the enable rules whenever the external damper's root field value
        ' changes.
        InitializeScreen()

    End Sub

    Private Sub InitializeScreen()

        ' Only damper type 0 enables the initialisation and configuration groups. For example, a
        ' value of 1 disables both.
        If veDamperType.Value = 0 Then

            gbInitialisation.Enabled = True
            gbConfiguration.Enabled = True

        Else

            gbInitialisation.Enabled = False
            gbConfiguration.Enabled = False

        End If

        ' The cast throws InvalidCastException if DevicePlatform is not a NeuronChipPlatform.
        ' Drive time is hidden on VavS devices.
        If CType(m_Resource.DevicePlatform, Model.Platforms.NeuronChip.NeuronChipPlatform).IsVavS Then

            veDriveTime.ProgrammerVisible = False

        Else

            veDriveTime.ProgrammerVisible = True

        End If

    End Sub

    Private Sub SetRangesForEditor(ByVal editor As Network.Win.Lon.ValueEditor, ByVal scaling As Double, ByVal format As String, ByVal minValue As Integer, ByVal maxValue As Integer, ByVal units As String)

        ' This copies the scaling, display format, limits and units onto one editor.
        editor.NumericScaling = scaling
        editor.NumericFormat = format
        editor.MinimumValue = minValue
        editor.MaximumValue = maxValue
        editor.CustomUnits = units

    End Sub

    Private Sub btnDamperInit_Click1(ByVal sender As Object, ByVal e As EventArgs) Handles btnDamperInit.Click

        ' Do not authorise simulation (resources should not be created)
        If Not m_UIPlatform.Application.DevicePlatform.DeviceIsOnline Then

            System.Windows.Forms.MessageBox.Show(String.Format(My.Resources.UI_Strings.General_RequestedOperationErrorOccured,
                                                   Environment.NewLine & My.Resources.UI_Strings.General_DeviceMustBePresent),
                                                    [Shared].Runtime.ApplicationInformation.ApplicationName,
                                                    System.Windows.Forms.MessageBoxButtons.OK,
                                                    System.Windows.Forms.MessageBoxIcon.Error)
            Exit Sub

        End If

        Dim initDlg As New VavDamperInitialisation()

        initDlg.UIPlatform = m_UIPlatform

        initDlg.ShowDialog()
        ' Forms shown with ShowDialog are not disposed on close, so this disposal is done
        ' explicitly.
        initDlg.Dispose()

    End Sub


End Class
End Namespace
