' A device whose connection and identity answers come from services it finds through GetService,
' with defaults when those services are absent. Name prefers a value that was set explicitly and
' otherwise takes the device-information service's DeviceName. Path and AccessKeyValue build on
' Name and on the connection service's display name. Connection state, closing and
' ConnectionStateChanged all go through the connection service, and two devices are compatible
' when their model identifiers match.
Imports Braretix.Network.Data.Services

''' <summary>
''' A generic description of a device.
''' </summary>
<NetworkInteroperabilitySupport(True)>
Public Class DynamicDevice
    Inherits DynamicNetworkObject
    Implements IObjectServer, IDevice

    ''' <summary>
    ''' An owned device keeps the base path. An unowned one is prefixed by its connection's display
    ''' name, so a device named Pump on a connection shown as Port1 gives Port1\Pump. Without a
    ''' connection service the path is just Name.
    ''' </summary>
    Public Overrides ReadOnly Property Path As String
        Get
            ' Another way to do it. Anyway, not implementing this property could be ok
            ' howether the path seems to be used in an other way.
            If Owner IsNot Nothing Then Return MyBase.Path

            Dim connectionService As IConnectionService = Me.GetService(Of IConnectionService)()
            If connectionService IsNot Nothing Then
                Return String.Format("{0}\{1}", connectionService.ConnectionDisplayName, Name)
            End If
            Return Name
        End Get
    End Property

    ''' <summary>
    ''' The access key is the path, so it changes whenever Name, the owner or the connection service
    ''' changes.
    ''' </summary>
    Public Overridable ReadOnly Property AccessKeyValue As String Implements IObjectServer.AccessKeyValue, IDevice.AccessKeyValue
        Get
            Return Path
        End Get
    End Property

    ''' <summary>
    ''' Without a connection service the display name is an empty string rather than Nothing.
    ''' </summary>
    Private ReadOnly Property IConnectionService_ConnectionDisplayName() As String Implements Services.IConnectionService.ConnectionDisplayName
        Get
            Dim connectionService As IConnectionService = Me.GetService(Of IConnectionService)()
            If connectionService IsNot Nothing Then Return connectionService.ConnectionDisplayName
            Return String.Empty
        End Get
    End Property

    ''' <summary>
    ''' A base name that is empty or unset is replaced by the device-information service's
    ''' DeviceName. The constructor sets it to empty, so a new device reports that service's name
    ''' until Name is assigned.
    ''' </summary>
    Public Overrides Property Name As String
        Get
            ' Another way to do it. Anyway, not implementing this property could be ok
            ' howether the path seems to be used in an other way.
            If String.IsNullOrEmpty(MyBase.Name) Then
                If Me.GetService(Of IDeviceInformationService)() IsNot Nothing Then
                    Return Me.GetService(Of IDeviceInformationService)().DeviceName
                End If
            End If
            Return MyBase.Name
        End Get
        Set(value As String)
            MyBase.Name = value
        End Set
    End Property

    Public Sub New()
        Me.New(Nothing)
    End Sub

    Public Sub New(owner As INetworkObject)
        MyBase.New(owner)
        Name = String.Empty

    End Sub

    ReadOnly Property IsOpen As Boolean Implements Services.IConnectionService.IsOpen
        Get
            Return Me.GetService(Of IConnectionService)() IsNot Nothing AndAlso Me.GetService(Of IConnectionService)().IsOpen
        End Get
    End Property

    ''' <summary>
    ''' For the IService contract the device reports itself as its own owner.
    ''' </summary>
    Private ReadOnly Property IDevice_Owner() As INetworkObject Implements IService.Owner
        Get
            Return Me
        End Get
    End Property

    Public Event ConnectionStateChanged As IConnectionService.ConnectionStateChangedEventHandler Implements Services.IConnectionService.ConnectionStateChanged

    Public Sub CloseConnection() Implements Services.IConnectionService.CloseConnection
        ' The early return means ConnectionStateChanged is raised only when an open connection is
        ' closed.
        If Not Me.IsOpen Then Return
        If Me.GetService(Of IConnectionService)() IsNot Nothing Then
            Me.GetService(Of IConnectionService)().CloseConnection()
        End If
        RaiseEvent ConnectionStateChanged(Me, New ConnectionStateChangedEventArgs(False, Me))
    End Sub

    ''' <summary>
    ''' Each side takes its model id from the database information service if present, else from the
    ''' device information service, else leaves it empty. The comparison ignores case, so ABC-1 and
    ''' abc-1 match, and two devices with neither service both yield empty strings and count as
    ''' compatible.
    ''' </summary>
    Public Function IsCompatibleWith(ByVal device As IDevice) As Boolean Implements IDevice.IsCompatibleWith
        Dim modelId1 As String = String.Empty
        Dim deviceInformationDB As IDatabaseDeviceInformationService = Me.GetService(Of IDatabaseDeviceInformationService)()
        Dim deviceInformation As IDeviceInformationService = Me.GetService(Of IDeviceInformationService)()
        If deviceInformationDB IsNot Nothing Then
            modelId1 = deviceInformationDB.ModelId
        Else
            If deviceInformation IsNot Nothing Then
                modelId1 = deviceInformation.ModelId
            End If
        End If
        Dim modelId2 As String = String.Empty
        Dim deviceX As INetworkObject = device
        deviceInformationDB = deviceX.GetService(Of IDatabaseDeviceInformationService)()
        deviceInformation = deviceX.GetService(Of IDeviceInformationService)()
        If deviceInformationDB IsNot Nothing Then
            modelId2 = deviceInformationDB.ModelId
        Else
            If deviceInformation IsNot Nothing Then
                modelId2 = deviceInformation.ModelId
            End If
        End If

        Return String.Equals(modelId1, modelId2, StringComparison.InvariantCultureIgnoreCase)
    End Function


    Public ReadOnly Property IsEnabledForCommunication() As Boolean Implements Services.IConnectionService.IsEnabledForCommunication, IDevice.IsEnabledForCommunication
        Get
            ' The generic device is always enabled.
            Return True
        End Get
    End Property

End Class
