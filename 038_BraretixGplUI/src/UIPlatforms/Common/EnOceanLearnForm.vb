' Runs a learn session for one EnOcean wireless device through the injected learn manager. On load
' it writes the sensor name into the title and instruction label, then starts learn mode. When the
' manager raises LearnedDataReceived, the device ID, equipment profile and RSSI are copied from
' the manager, the result is set to OK and the form closes. Closing by any path stops learn mode
' and drops the manager reference.
Imports System.Windows.Forms
Imports Infragistics.Win.UltraWinTree
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.UI.UIPlatforms.Common

Namespace UIPlatforms.Common
    Public Class EnOceanLearnForm

#Region "Private Fields"
        Private m_Application As GplApplication
        ''' <summary>
        ''' This default and the ones below are what DeviceId, EquipmentProfile and RSSI return if
        ''' the form closes without learning a device, so callers should read them only after an OK
        ''' result.
        ''' </summary>
        Private m_DeviceId As String = "00000000"
        Private m_EquipmentProfile As Integer = 0
        Private m_RSSI As Int16 = -255
        Private m_SensorDisplayName As String = "wireless"
        Private Const FormTitleFormat As String = "Learn {0} device ID"
        Private Const PressLearnInstructionFormat As String = "Press the ""Learn"" button on your {0} device"
#End Region

#Region "Properties"
        ''' <summary>
        ''' WithEvents lets LearnedDataReceived below be wired through Handles. The field is cleared
        ''' in FormClosed, so it must not be used after the form closes.
        ''' </summary>
        Private WithEvents m_WirelessManager As IEnOceanDeviceLearnManager
        Public Property Application As GplApplication
            Get
                Return Me.m_Application
            End Get
            Set(value As GplApplication)
                Me.m_Application = value
            End Set
        End Property
        Public ReadOnly Property DeviceId As String
            Get
                Return m_DeviceId
            End Get
        End Property

        Public ReadOnly Property EquipmentProfile As Integer
            Get
                Return m_EquipmentProfile
            End Get
        End Property

        Public ReadOnly Property RSSI As Int16
            Get
                Return m_RSSI
            End Get
        End Property

        Public Property SensorDisplayName As String
            Set(value As String)
                Me.m_SensorDisplayName = value
                ' Refreshes the title and label at once, so a name set while the form is shown
                ' also takes effect. Load repeats the call for a name set beforehand.
                UpdateSensorDisplayName()
            End Set
            Get
                Return m_SensorDisplayName
            End Get
        End Property

#End Region

        Public Sub New(ByVal learnManager As IEnOceanDeviceLearnManager)
            InitializeComponent()
            Me.m_WirelessManager = learnManager
        End Sub

#Region "Event Handlers"
        Private Sub WirelessInputConfiguration_Load(sender As Object, e As EventArgs) Handles Me.Load
            Me.Height = ScalingHelper.ScaleHeight(141)
            UpdateSensorDisplayName()
            ' Learn mode starts only after the text is set. It is stopped again in FormClosed
            ' whichever way the form closes.
            Me.m_WirelessManager.StartLearnMode()
        End Sub

        Private Sub WirelessInputConfiguration_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
            Me.m_WirelessManager.StopLearnMode()
            ' Setting a WithEvents field to Nothing detaches its handlers, so a late
            ' LearnedDataReceived is not handled by the closed form.
            Me.m_WirelessManager = Nothing
        End Sub


        Private Sub btnStopLearnMode_Click(sender As Object, e As EventArgs) Handles btnStopLearnMode.Click
            ' Learn mode is also stopped by FormClosed. DialogResult is not set to OK here, so the
            ' caller does not receive OK.
            Me.m_WirelessManager.StopLearnMode()
            Me.Close()

        End Sub

        Private Sub LearnedDataReceived(sender As Object, e As EventArgs) Handles m_WirelessManager.LearnedDataReceived
            CheckLearnedDevice(m_WirelessManager.DeviceId)
        End Sub
#End Region
#Region "Private Methods"
        Private Sub CheckLearnedDevice(ByVal deviceId As String)

            ' All three values come from the manager's current state, not from the deviceId
            ' argument.
            m_DeviceId = m_WirelessManager.DeviceId
            m_EquipmentProfile = m_WirelessManager.EquipmentProfile
            m_RSSI = m_WirelessManager.RSSI

            ' Setting OK before Close is what tells the caller that the three properties now hold
            ' learned data.
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End Sub

        Private Sub UpdateSensorDisplayName()
            Me.Text = String.Format(FormTitleFormat, SensorDisplayName)
            Me.lblPressLearnInstruction.Text = String.Format(PressLearnInstructionFormat, SensorDisplayName)
        End Sub
#End Region


    End Class

End Namespace
