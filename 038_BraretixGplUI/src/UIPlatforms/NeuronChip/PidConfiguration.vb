' A Windows Forms dialog for editing a NeuronChipPid resource that belongs to a DualPid shape. The
' caller must set Resource, Shape and UIPlatform before the form loads, because Load reads them.
' Load binds the resource to objPanel, titles the form after the shape, and shows the
' reverse-action field only for PidLoop shapes. OK saves the panel's edits, configures the device,
' marks the project as changed and closes with an OK result.
Imports Braretix.Gpl.Model.Configuration.NeuronChip
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Shared.Runtime

Namespace UIPlatforms.NeuronChip
Public Class PidConfiguration

    Private m_Resource As NeuronChipPid
    Private m_Shape As DualPid
    Private m_Locked As Boolean
    Private m_InitialModeSimple As Boolean = True
    Private m_UIPlatform As NeuronChipUIPlatform

#Region "Properties"

    Public Property Resource() As NeuronChipPid
        Get
            Return m_Resource
        End Get
        Set(ByVal Value As NeuronChipPid)
            m_Resource = Value
        End Set
    End Property

    Public Property Shape() As DualPid
        Get
            Return m_Shape
        End Get
        Set(ByVal Value As DualPid)
            m_Shape = Value
        End Set
    End Property

    Public Property UIPlatform() As NeuronChipUIPlatform
        Get
            Return m_UIPlatform
        End Get
        Set(ByVal Value As NeuronChipUIPlatform)
            m_UIPlatform = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' If Shape is Nothing when the form loads, the caption line throws a NullReferenceException.
    ''' </summary>
    Private Sub PidConfiguration_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath()

        Me.objPanel.ObjectToBind = Me.m_Resource

        Me.Text = Me.m_Shape.Name + " Configuration"

        ' Adjust reverse action visibility
        If TypeOf Me.m_Shape Is PidLoop Then
            Me.bfeReverse.ProgrammerVisible = True
        Else
            Me.bfeReverse.ProgrammerVisible = False
        End If

    End Sub

    ''' <summary>
    ''' This runs on every close, so objPanel.Cancel is also called after a successful OK that has
    ''' already saved.
    ''' </summary>
    Private Sub PidConfiguration_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        Me.objPanel.Cancel()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' While the panel reports an input error, OK does nothing and the dialog stays open.
        If Not Me.objPanel.IsInError Then

            Try

                Cursor = Cursors.WaitCursor

                Me.objPanel.Save()

                ' Configure Device
                Me.m_Resource.ConfigureDeviceAsync(Me.m_Resource.DevicePlatform)
                ' tells user the project has been modified
                m_UIPlatform.Application.ProjectManager.Project.NotifyProjectChanged()

                Me.DialogResult = System.Windows.Forms.DialogResult.OK

                Me.Close()
            Catch InvalidConf As InvalidConfigurationException
                MessageBox.Show(InvalidConf.Message, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Catch ex As Exception
                MessageBox.Show(String.Format(My.Resources.UI_Strings.General_ConfigurationErrorOccured, vbCrLf & ex.Message), ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                ' The wait cursor is reset whether the save succeeds or fails.
                Cursor = Cursors.Default
            End Try

        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

End Class
End Namespace
