' Shows a form that, on load, calls InitializeDamper through a balancing manager and then watches
' the device's nvoDamperPos network variable, polling at an interval of 10000. A position update
' carrying any value other than 163.835 closes the form. Closing by any route stops the monitor
' and calls NormalOperation on the manager. UIPlatform must be set before the form loads.
Imports Braretix.Gpl.Model.Configuration.NeuronChip
Imports Braretix.Gpl.Model.Platforms.NeuronChip
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon

Namespace UIPlatforms.NeuronChip
Public Class VavDamperInitialisation

    Private WithEvents m_BalancingManager As NeuronChipVavBalancingManager

    Private m_UIPlatform As NeuronChipUIPlatform
    ''' <summary>
    ''' Load dereferences this without a null check, so it must be assigned before the form is
    ''' shown.
    ''' </summary>
    Property UIPlatform As NeuronChipUIPlatform
        Get
            Return m_UIPlatform
        End Get
        Set(value As NeuronChipUIPlatform)
            m_UIPlatform = value
        End Set
    End Property

    Private m_NvMonitor As NetworkVariableMonitor

    Private Sub VavDamperInitialisation_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        m_BalancingManager = New NeuronChipVavBalancingManager(CType(m_UIPlatform.Application.DevicePlatform, NeuronChipPlatform))
        m_BalancingManager.InitializeDamper()

        m_NvMonitor = New NetworkVariableMonitor(CType(m_UIPlatform.Application.ObjectServer, IEventSynchronizable))

        Dim monitoredNv As INetworkVariable
        monitoredNv = CType(CType(CType(m_UIPlatform.Application.DevicePlatform, NeuronChipPlatform).Device, RootEntity).GetEntityFromQuery("LonMarkObjects/NetworkVariables:ProgrammaticName=nvoDamperPos"), INetworkVariable)
        CType(monitoredNv, ILonDataObject).Refresh()
        m_NvMonitor.RegisterVariable(monitoredNv)
        m_NvMonitor.PollInterval = 10000
        m_NvMonitor.StartMonitoring()

        ' The handler is attached only after StartMonitoring, so an update raised before this line
        ' would not reach it.
        AddHandler m_NvMonitor.NetworkVariableUpdated, AddressOf DamperPositionValueChanged

    End Sub

    Private Sub VavDamperInitialisation_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed

        ' This runs on every close path, whether from Cancel or a position update, so
        ' NormalOperation always follows the InitializeDamper call made in Load.
        m_NvMonitor.StopMonitoring()
        m_BalancingManager.NormalOperation()

        RemoveHandler m_NvMonitor.NetworkVariableUpdated, AddressOf DamperPositionValueChanged
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub DamperPositionValueChanged(sender As Object, e As Network.Data.Lon.NetworkVariableUpdatedEventArgs)
        ' Only a value exactly equal to 163.835 keeps the form open.
        If e.Value <> 163.835 Then
            Me.Close()
        End If
    End Sub

End Class
End Namespace
