Imports Braretix.Network.Data

''' <summary>
''' What a plug-in starter is connected to: the object server, and the network and device the
''' application was started for, when it was started for one.
''' </summary>
Public Class ConnectionContext

    Private m_Server As IObjectServer
    Private m_Network As INetwork
    Private m_Device As IDevice

    Public Sub New(server As IObjectServer, network As INetwork, device As IDevice)
        m_Server = server
        m_Network = network
        m_Device = device
    End Sub

    Public ReadOnly Property Server As IObjectServer
        Get
            Return m_Server
        End Get
    End Property

    Public ReadOnly Property Network As INetwork
        Get
            Return m_Network
        End Get
    End Property

    Public ReadOnly Property Device As IDevice
        Get
            Return m_Device
        End Get
    End Property

End Class
