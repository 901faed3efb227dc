' Represents an LNS subsystem as a device folder whose nested subsystems and application devices
' become its child folders and devices. Both child collections are filled through loaders over the
' subsystem's Subsystems and AppDevices collections. AddDevice and RemoveDevice change the LNS
' subsystem as well as the local Devices collection, so the two lists stay matched.
Imports System.Runtime.InteropServices
Imports Echelon.LNS.Interop
Imports Braretix.Shared.Runtime

Namespace Lon.Lns
    Public Class LnsDeviceFolder
        Inherits LonDeviceFolder
        Implements ILnsEntity

        ' Fields the members below read and write.
        Private m_DeviceFolders As GenericNetworkObjectCollection(Of DeviceFolder)
        Private m_Devices As GenericNetworkObjectCollection(Of Device)

#Region "Properties"
        Public Overrides Property Name() As String
            Get
                Return m_LnsSubSystem.Name
            End Get
            Set(ByVal value As String)
                Try
                    m_LnsSubSystem.Name = value
                Catch ex As Exception
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw

                End Try
            End Set
        End Property

        Public Overrides ReadOnly Property Devices() As GenericNetworkObjectCollection(Of Device)
            Get
                Return m_Devices
            End Get
        End Property

        Public Overrides ReadOnly Property DeviceFolders() As GenericNetworkObjectCollection(Of DeviceFolder)
            Get
                Return m_DeviceFolders
            End Get
        End Property

#End Region

        Sub New(ByVal owner As IDeviceFolderContainer, ByVal lnsSubSystem As Echelon.LNS.Interop.LcaSubsystem)
            MyBase.New(owner)
            m_LnsSubSystem = lnsSubSystem

            ' Child subsystems are wrapped as LnsDeviceFolder and application devices as
            ' LnsDevice, both through loaders on the same subsystem; the loader variable is reused
            ' for the second collection.
            Dim lnsLoader As New LnsEntityCollectionLoader(m_LnsSubSystem, "Subsystems", GetType(LnsDeviceFolder))
            m_DeviceFolders = New GenericNetworkObjectCollection(Of DeviceFolder)(Me, "DeviceFolders", lnsLoader)
            Me.SubObjects.Add(m_DeviceFolders)

            lnsLoader = New LnsEntityCollectionLoader(m_LnsSubSystem, "AppDevices", GetType(LnsDevice))
            m_Devices = New GenericNetworkObjectCollection(Of Device)(Me, "Devices", lnsLoader)
            Me.SubObjects.Add(m_Devices)
        End Sub

#Region "Methods"
        Public Overloads Function AddDevice(ByVal deviceName As String, ByVal deviceTemplate As LnsDeviceTemplate) As LonDevice
            Dim lcaDevice As LcaAppDevice

            Try
                ' The LNS add runs inside a network transaction that is committed before the
                ' wrapper is built; any exception is logged, the transaction is cancelled, and the
                ' exception is rethrown.
                CType(Me.Network, LonNetwork).StartTransaction()
                '-------------------------------
                ' Add new device
                '------------------------------
                Dim appDevices As LcaAppDevices = m_LnsSubSystem.AppDevices
                ' Each new device is attached to the network's first channel, Channels(0), and is
                ' created from the interop object of the given template.
                lcaDevice = CType(appDevices.Add(deviceName, deviceTemplate.LnsInteropDeviceTemplate, CType(Me.Network, LnsNetwork).Channels(0).LnsInteropChannel, Nothing), LcaAppDevice)
                '-----------------------------
                ' END
                '-----------------------------
                CType(Me.Network, LonNetwork).CommitTransaction()

                ' Only after the commit is the LnsDevice wrapper created and added to the local
                ' Devices collection.
                Dim newDevice As New LnsDevice(Me, lcaDevice)
                m_Devices.Add(newDevice)
                Return newDevice

            Catch ex As COMException
                ErrorManager.LogErrorBackgroundOnly(ex)
                CType(Me.Network, LonNetwork).CancelTransaction()
                Throw

            Catch ex As Exception
                ErrorManager.LogErrorBackgroundOnly(ex)
                CType(Me.Network, LonNetwork).CancelTransaction()
                Throw

            End Try
        End Function

        Public Overrides Sub RemoveDevice(ByVal device As LonDevice)
            Dim appDevices As LcaAppDevices = m_LnsSubSystem.AppDevices


            ' The LNS device is removed by its Name and then the wrapper is removed locally; if
            ' the LNS removal throws, the local collection is left unchanged.
            appDevices.Remove(device.Name)
            m_Devices.Remove(device)
        End Sub

#End Region

#Region "Fields"
        Private WithEvents m_LnsSubSystem As Echelon.LNS.Interop.LcaSubsystem

#End Region
    End Class
End Namespace
