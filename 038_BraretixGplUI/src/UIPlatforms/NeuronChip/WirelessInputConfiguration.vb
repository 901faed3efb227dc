' Runs a dialog that puts the NeuronChip wireless manager into learn mode and captures the ID of
' one newly learned module. Load creates the manager from the application's device platform and
' starts learning. The manager's LearnedModulesUpdated event then decides the outcome through
' CheckLearnedModule. Application and Resource must be set before the form is shown.
Imports Braretix.Gpl.Model.Configuration.NeuronChip
Imports NLog
Imports Braretix.Shared.Runtime

Namespace UIPlatforms.NeuronChip
Public Class WirelessInputConfiguration

#Region " Private fields "

  ''' <summary>
  ''' WithEvents lets the LearnedModulesUpdated handler attach as soon as Load assigns the manager.
  ''' </summary>
  Private WithEvents m_WirelessManager As NeuronChipWirelessInputManager
  Private m_Application As GplApplication
  ''' <summary>
  ''' Stays empty unless a module ID is accepted; callers read it through LearnedModuleId after the
  ''' dialog closes.
  ''' </summary>
  Private m_LearnedModuleId As String = String.Empty

  Private m_Resource As NeuronChipWirelessModuleResource

#End Region ' Private fields

#Region " Public properties "

  Public Property Application() As GplApplication
    Get
      Return m_Application
    End Get
    Set(ByVal value As GplApplication)
      m_Application = value
    End Set
  End Property

  Public ReadOnly Property LearnedModuleId() As String
    Get
      Return m_LearnedModuleId
    End Get
  End Property

  Public Property Resource() As NeuronChipWirelessModuleResource
    Get
      Return m_Resource
    End Get
    Set(ByVal value As NeuronChipWirelessModuleResource)
      m_Resource = value
    End Set
  End Property

#End Region ' Public properties

#Region " Private event handlers "

  Private Sub WirelessInputConfiguration_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

    ' CType throws InvalidCastException if the device platform is not a NeuronChipPlatform.
    m_WirelessManager = CType(m_Application.DevicePlatform, Model.Platforms.NeuronChip.NeuronChipPlatform).CreateWirelessManager()

    m_WirelessManager.StartLearnMode()
  End Sub

  Private Sub WirelessInputConfiguration_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
    ' Every way of closing the form passes through here, so learn mode is stopped however the
    ' dialog ends.
    m_WirelessManager.StopLearnMode()
  End Sub

  Private Sub btnStopLearnMode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStopLearnMode.Click
    m_WirelessManager.StopLearnMode()
    Me.Close()
  End Sub

  Private Sub m_WirelessManager_LearnedModulesUpdated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_WirelessManager.LearnedModulesUpdated
    ' An empty list ends the dialog with Cancel; otherwise only the first learned ID is examined.
    If m_WirelessManager.LearnedModuleIds.Count = 0 Then
      Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
      Me.Close()
    Else
      CheckLearnedModule(m_WirelessManager.LearnedModuleIds(0))
    End If
  End Sub

#End Region ' Private event handlers

#Region " Private methods "

  Private Sub CheckLearnedModule(ByVal moduleId As String)
    ' On Yes, learning restarts and the dialog stays open for the next update; on No, the ID is
    ' discarded and the form closes.
    If m_Resource.IsModuleIdAlreadyAssigned(moduleId) Then
      Select Case MessageBox.Show(String.Format(My.Resources.UI_Strings.WirelessInputConfiguration_CheckLearnedModule_ModuleIdAlreadyAssigned, moduleId) + Environment.NewLine + My.Resources.UI_Strings.WirelessInputConfiguration_CheckLearnedModule_ContinueLearning, ApplicationInformation.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        Case Windows.Forms.DialogResult.Yes
          m_WirelessManager.StartLearnMode()
        Case Windows.Forms.DialogResult.No
          m_LearnedModuleId = String.Empty
          Me.Close()
      End Select
    Else
      Dim logger As Logger = LogManager.GetLogger("PlatformTraceSource")
      logger.Info("Learned wireless ModuleId """ + moduleId + """")
      m_LearnedModuleId = moduleId
      Me.DialogResult = System.Windows.Forms.DialogResult.OK
      Me.Close()
    End If
  End Sub

#End Region ' Private methods

End Class
End Namespace
