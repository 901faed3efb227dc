' Dialog that puts the connected BACnet device into learn mode for a wireless input module and
' closes with OK once a module is learned. Load creates a BacnetWirelessInputManager for the
' application's device and starts learn mode, so Application must be set before the form is shown.
' When the manager raises LearnedDataReceived, the module id, equipment profile and RSSI are
' copied into fields exposed through read-only properties. Every close stops learn mode through
' FormClosed.
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Network.Data.Bacnet

Namespace UIPlatforms.Bacnet
Public Partial Class WirelessInputConfiguration

    ''' <summary>
    ''' WithEvents connects LearnedDataReceived to its handler. Setting this field to Nothing on
    ''' close detaches that handler.
    ''' </summary>
    Private WithEvents m_WirelessManager As BacnetWirelessInputManager
    Private m_Application As GplApplication

    ''' <summary>
    ''' These initial values are what the properties return if the dialog closes before any module
    ''' is learned.
    ''' </summary>
    Private m_ModuleId As String = "00000000"
    Private m_EquipmentProfile As Integer = 0
    Private m_RSSI As Short = -255
    Private m_Resource As BacnetWirelessModuleResource

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Public Property Application() As GplApplication
        Get
            Return m_Application
        End Get
        Set(ByVal value As GplApplication)
            m_Application = value
        End Set
    End Property

    Public ReadOnly Property ModuleId() As String
        Get
            Return m_ModuleId
        End Get
    End Property

    Public ReadOnly Property EquipmentProfile() As Integer
        Get
            Return m_EquipmentProfile
        End Get
    End Property

    Public ReadOnly Property RSSI() As Short
        Get
            Return m_RSSI
        End Get
    End Property

    Public Property Resource() As BacnetWirelessModuleResource
        Get
            Return m_Resource
        End Get
        Set(value As BacnetWirelessModuleResource)
            m_Resource = value
        End Set
    End Property

    Private Sub WirelessInputConfiguration_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Height = ScalingHelper.ScaleHeight(141)

        ' The cast requires the application's device platform to hold a BacnetDevice.
        m_WirelessManager = New Model.Configuration.Bacnet.BacnetWirelessInputManager(CType(Me.Application.DevicePlatform.Device, BacnetDevice))
        m_WirelessManager.StartLearnMode()
    End Sub

    Private Sub WirelessInputConfiguration_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        ' This runs for every way of closing, including the OK path after a module is learned.
        m_WirelessManager.StopLearnMode()

        m_WirelessManager = Nothing
    End Sub

    Private Sub btnStopLearnMode_Click(sender As Object, e As EventArgs) Handles btnStopLearnMode.Click
        ' Learn mode is stopped here and then again by FormClosed, which Close triggers.
        m_WirelessManager.StopLearnMode()
        Me.Close()
    End Sub

    Private Sub LearnedDataReceived(sender As Object, e As EventArgs) Handles m_WirelessManager.LearnedDataReceived
        CheckLearnedModule(m_WirelessManager.ModuleId)
    End Sub

    Private Sub CheckLearnedModule(moduleId As String)
        ' The values are read from the manager rather than from the parameter.
        m_ModuleId = m_WirelessManager.ModuleId
        m_EquipmentProfile = m_WirelessManager.EquipmentProfile
        m_RSSI = m_WirelessManager.RSSI

        ' DialogResult is set before Close, so the caller of ShowDialog sees OK and can then read
        ' ModuleId, EquipmentProfile and RSSI.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

End Class
End Namespace
