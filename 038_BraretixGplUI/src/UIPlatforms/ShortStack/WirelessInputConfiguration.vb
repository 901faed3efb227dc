' Runs a learn-mode dialog for a wireless input module. On load it creates a wireless input
' manager over the application's device platform and starts learn mode. When the manager raises
' LearnedDataReceived, the dialog copies the module ID, equipment profile and signal strength into
' its own fields, sets an OK result and closes. Every close path, including the stop button,
' passes through FormClosed, which stops learn mode and drops the manager. The read-only
' properties keep their initial values unless data was learned.
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model.Platforms.ShortStack

Namespace UIPlatforms.ShortStack
Public Class WirelessInputConfiguration

    Private WithEvents m_WirelessManager As ShortStackWirelessInputManager

    Public Sub New()
        InitializeComponent()
    End Sub

    Private m_Application As GplApplication

    ''' <summary>
    ''' Application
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
    ''' Initial value returned by ModuleId if the dialog closes before any module is learned.
    ''' </summary>
    Private m_ModuleId As String = "00000000"

    ''' <summary>
    ''' Get the learned module ID.
    ''' </summary>
    Public ReadOnly Property ModuleId As String
        Get
            Return m_ModuleId
        End Get
    End Property

    Private m_EquipmentProfile As Integer = 0

    ''' <summary>
    ''' Get the equipment profile.
    ''' </summary>
    Public ReadOnly Property EquipmentProfile As Integer
        Get
            Return m_EquipmentProfile
        End Get
    End Property

    ''' <summary>
    ''' Starts at the bottom of the stated -255 to 0 dBm range until a reading is learned.
    ''' </summary>
    Private m_RSSI As Short = -255

    ''' <summary>
    ''' Get the wireless signal strength format -255 to 0 dBm.
    ''' </summary>
    Public ReadOnly Property RSSI As Short
        Get
            Return m_RSSI
        End Get
    End Property

    Private m_Resource As ShortStackWirelessModuleResource

    ''' <summary>
    ''' Get or set the resource.
    ''' </summary>
    Public Property Resource As ShortStackWirelessModuleResource
        Get
            Return m_Resource
        End Get
        Set(value As ShortStackWirelessModuleResource)
            m_Resource = value
        End Set
    End Property

    Private Sub WirelessInputConfiguration_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        Me.Height = ScalingHelper.ScaleHeight(141)
        ' Application must be set before the form loads, and its DevicePlatform must be a
        ' ShortStackPlatform or the cast fails.
        Me.m_WirelessManager = New ShortStackWirelessInputManager(CType(Me.Application.DevicePlatform, ShortStackPlatform))
        Me.m_WirelessManager.StartLearnMode()
    End Sub

    Private Sub WirelessInputConfiguration_FormClosed(sender As System.Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' The stop button reaches here too through Close, so learn mode is stopped again on that
        ' path.
        Me.m_WirelessManager.StopLearnMode()
        Me.m_WirelessManager = Nothing
    End Sub

#Region " Handlers "

    Private Sub btnStopLearnMode_Click(sender As System.Object, e As System.EventArgs) Handles btnStopLearnMode.Click
        Me.m_WirelessManager.StopLearnMode()
        Me.Close()
    End Sub

    Private Sub LearnedDataReceived(sender As Object, e As System.EventArgs) Handles m_WirelessManager.LearnedDataReceived
        Me.CheckLearnedModule(Me.m_WirelessManager.ModuleId)
    End Sub


#End Region

#Region " Helper "

    Private Sub CheckLearnedModule(moduleId As String)
        Me.m_ModuleId = Me.m_WirelessManager.ModuleId
        Me.m_EquipmentProfile = Me.m_WirelessManager.EquipmentProfile
        Me.m_RSSI = Me.m_WirelessManager.RSSI

        ' OK tells the caller that ModuleId, EquipmentProfile and RSSI now hold learned values;
        ' the stop button closes without setting a result.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

#End Region


End Class
End Namespace
