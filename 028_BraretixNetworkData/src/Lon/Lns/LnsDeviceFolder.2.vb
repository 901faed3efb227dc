' Presents an LNS subsystem as a device folder. Its name is kept only in the COM subsystem, and
' its child subsystems and application devices appear as two collections filled by loaders. The
' constructor wires each collection to a loader over one subsystem property. AddDevice and
' RemoveDevice change the LNS database and mirror the change in the local Devices collection.
' Lookup by unique identifier searches child folders before this folder's own devices, so a match
' found in a child folder is returned first.
Imports System.Runtime.InteropServices
Imports Braretix.Shared.Runtime

Namespace Lon.Lns

    Public Class LnsDeviceFolder
        Inherits LonDeviceFolder
        Implements ILnsEntity

        ' Members
        Private m_LnsSubSystem As Echelon.LNS.Interop.LcaSubsystem
        Private m_Devices As GenericNetworkObjectCollection(Of Device)
        Private m_DeviceFolders As GenericNetworkObjectCollection(Of DeviceFolder)

        ' Properties
        Public Overrides Property Name() As String
            Get
                ' There is no local copy, so every read returns the subsystem's current name.
                Return m_LnsSubSystem.Name
            End Get
            Set(ByVal value As String)
                ' A failed rename is logged in the background and rethrown unchanged to the
                ' caller.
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

        ''' <summary>
        ''' Create a new device folder.
        ''' </summary>
        Public Sub New(ByVal owner As IDeviceFolderContainer, ByVal lnsSubSystem As Echelon.LNS.Interop.LcaSubsystem)
            MyBase.New(owner)

            m_LnsSubSystem = lnsSubSystem

            ' Super lazy load to avoid retreiving the name and creating useless sub folder
            Dim loader As New LnsEntityCollectionLoader(m_LnsSubSystem, "Subsystems", GetType(LnsDeviceFolder))
            ' The loader gets the COM property name "Subsystems" and the wrapper type, so child
            ' subsystems become LnsDeviceFolder items when the collection loads.
            m_DeviceFolders = New GenericNetworkObjectCollection(Of DeviceFolder)(Me, "DeviceFolders", loader)
            SubObjects.Add(m_DeviceFolders)

            ' Create the devices collection
            loader = New LnsEntityCollectionLoader(m_LnsSubSystem, "AppDevices", GetType(LnsDevice))
            ' Devices follow the same pattern: items of the "AppDevices" property are wrapped as
            ' LnsDevice.
            m_Devices = New GenericNetworkObjectCollection(Of Device)(Me, "Devices", loader)
            SubObjects.Add(m_Devices)
        End Sub

        ' Methods
        Public Function AddDevice(ByVal deviceName As String, ByVal deviceTemplate As LnsDeviceTemplate) As LonDevice
            ' The device is created inside a network transaction with the template's interop
            ' object and the network's first channel, so the network must be an LnsNetwork with at
            ' least one channel. The COM device is wrapped in an LnsDevice and added to Devices
            ' only after the commit. On any exception the error is logged, the transaction is
            ' cancelled and the original exception is rethrown.
            Try
                ' Start a transaction
                CType(Me.Network, LonNetwork).StartTransaction()

                ' Create a new device on the network
                Dim lcaDevice As Echelon.LNS.Interop.LcaAppDevice = m_LnsSubSystem.AppDevices.Add(deviceName, deviceTemplate.LnsInteropDeviceTemplate, CType(Me.Network, LnsNetwork).Channels(0).LnsInteropChannel, Nothing)

                ' Commit the transaction
                CType(Me.Network, LonNetwork).CommitTransaction()

                ' Create a new device, add it to the collection.
                Dim newDevice As LonDevice = New LnsDevice(Me, lcaDevice)
                m_Devices.Add(newDevice)
                Return newDevice
            Catch ex As COMException
                ErrorManager.LogErrorBackgroundOnly(ex)

                ' Cancel the transaction
                CType(Me.Network, LonNetwork).CancelTransaction()

                ' Throw exception
                Throw
            Catch ex As Exception
                ErrorManager.LogErrorBackgroundOnly(ex)

                ' Cancel the transaction
                CType(Me.Network, LonNetwork).CancelTransaction()

                ' Throw exception
                Throw
            End Try
        End Function

        ''' <summary>
        ''' The device is deleted from the LNS subsystem by name before it leaves the local
        ''' collection, so if the COM removal throws, Devices still holds it.
        ''' </summary>
        Public Overrides Sub RemoveDevice(ByVal device As LonDevice)
            ' Delete the device.
            m_LnsSubSystem.AppDevices.Remove(device.Name)

            ' Remove the device from the collection.
            m_Devices.Remove(device)
        End Sub

        ''' <summary>
        ''' Searches depth first: each child folder's subtree is tried in order, then each device
        ''' here, and the first non-null result is returned. Nothing means no match anywhere below
        ''' this folder. The typed loops expect every child to be an LnsDeviceFolder and every
        ''' device an LnsDevice; any other item makes the cast throw.
        ''' </summary>
        Public Overrides Function GetDeviceByUniqueIdentifier(ByVal uid As String) As IDevice
            For Each folder As LnsDeviceFolder In DeviceFolders
                Dim foundDevice As IDevice
                foundDevice = folder.GetDeviceByUniqueIdentifier(uid)
                If foundDevice IsNot Nothing Then
                    Return foundDevice
                End If
            Next

            For Each currentDevice As LnsDevice In Devices
                Dim tempDevice As IDevice
                tempDevice = currentDevice.GetDeviceByUniqueIdentifier(uid)
                If tempDevice IsNot Nothing Then
                    Return tempDevice
                End If
            Next

            Return Nothing
        End Function

    End Class
End Namespace
