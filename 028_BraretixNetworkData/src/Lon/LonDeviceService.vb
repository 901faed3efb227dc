' Adapts a LonDevice to ILonService. Nearly every member hands its call straight to the wrapped
' device. LonMarkObjects instead builds a new collection from the device's objects, and
' IsFeatureSupported asks the device's object server. The device given to the constructor is kept
' for the life of the service. Its DeviceStateChanged event is re-raised as the service's own
' event, so subscribers of the service see every state change of the device.
Namespace Lon
    ''' <summary>
    ''' The LON service of a LON device (AX, LNS, …): what the platforms, their UI and the Scheduler ask of a LON device
    ''' through <see cref="ILonService"/>, handed on to the device and its object server. Every LON device adds one.
    ''' </summary>
    Public Class LonDeviceService
        Implements ILonService

        ''' <summary>
        ''' The device every member reads from or delegates to; it is set once in the constructor
        ''' and is also what Owner returns.
        ''' </summary>
        Private ReadOnly m_Device As LonDevice

        Public Event DeviceStateChanged(sender As Object, e As DeviceStateChangedEventArgs) Implements ILonService.DeviceStateChanged

        Public Sub New(device As LonDevice)
            m_Device = device
            ' The lambda re-raises with the device's sender and arguments unchanged, so handlers
            ' see the device, not this service, as sender. No RemoveHandler is made here, so the
            ' device's event keeps a reference to this service for as long as the device lives.
            AddHandler device.DeviceStateChanged, Sub(sender, e) RaiseEvent DeviceStateChanged(sender, e)
        End Sub

        Public ReadOnly Property Owner As INetworkObject Implements Services.IService.Owner
            Get
                Return m_Device
            End Get
        End Property

        Public ReadOnly Property ProgramId As ProgramIdInfo Implements ILonService.ProgramId
            Get
                Return m_Device.ProgramId
            End Get
        End Property

        Public ReadOnly Property State As DeviceState Implements ILonService.State
            Get
                Return m_Device.State
            End Get
        End Property

        Public ReadOnly Property LonMarkObjects As GenericNetworkObjectCollection(Of ILonMarkObject) Implements ILonService.LonMarkObjects
            Get
                ' Each read builds a fresh collection, created with the device and the name
                ' "LonMarkObjects", so a caller gets the device's objects as they are at that
                ' moment. The typed loop variable converts each element to LonMarkObject and
                ' throws InvalidCastException for any other kind.
                Dim result As New GenericNetworkObjectCollection(Of ILonMarkObject)(m_Device, "LonMarkObjects")
                For Each lonMarkObject As LonMarkObject In m_Device.LonMarkObjects
                    result.FastAdd(lonMarkObject)
                Next
                Return result
            End Get
        End Property

        Public Function GetObjectFromQuery(query As String, caseSensitive As Boolean) As INetworkObject Implements ILonService.GetObjectFromQuery
            ' TryCast returns Nothing both when the device finds nothing and when the found object
            ' does not implement INetworkObject, so a caller cannot tell the two cases apart.
            Return TryCast(m_Device.GetObjectFromQuery(query, caseSensitive), INetworkObject)
        End Function

        ''' <summary>
        ''' The FTP, message, state, date, reset and factory members below pass their arguments to
        ''' the device unchanged and return its result; any checks or exceptions come from the
        ''' device.
        ''' </summary>
        Public Sub WriteFtpFile(transfer As FileTransfer) Implements ILonService.WriteFtpFile
            m_Device.WriteFtpFile(transfer)
        End Sub

        Public Sub WriteFtpFile(fileIndex As Integer, startPosition As Integer, data() As Byte) Implements ILonService.WriteFtpFile
            m_Device.WriteFtpFile(fileIndex, startPosition, data)
        End Sub

        Public Sub ReadFtpFile(transfer As FileTransfer) Implements ILonService.ReadFtpFile
            m_Device.ReadFtpFile(transfer)
        End Sub

        Public Function ReadFtpFile(fileIndex As Integer, startPosition As Integer, length As Integer) As Byte() Implements ILonService.ReadFtpFile
            Return m_Device.ReadFtpFile(fileIndex, startPosition, length)
        End Function

        Public Function SendMessage(message As ExplicitMessage, retryCount As Integer, retryTimer As Integer) As ExplicitMessage Implements ILonService.SendMessage
            Return m_Device.SendMessage(message, retryCount, retryTimer)
        End Function

        Public Sub RefreshState() Implements ILonService.RefreshState
            m_Device.RefreshState()
        End Sub

        Public Function GetDateTime() As Date Implements ILonService.GetDateTime
            Return m_Device.GetDateTime()
        End Function

        Public Sub SetDateTime(currentDate As Date) Implements ILonService.SetDateTime
            m_Device.SetDateTime(currentDate)
        End Sub

        Public Function CreateMultipleConfigurationPropertyManager() As MultipleConfigurationPropertyManager Implements ILonService.CreateMultipleConfigurationPropertyManager
            Return m_Device.CreateMultipleConfigurationPropertyManager()
        End Function

        Public Function CreateMessageTagMonitor(messageTagName As String, messageCode As Integer) As MessageTagMonitor Implements ILonService.CreateMessageTagMonitor
            Return m_Device.CreateMessageTagMonitor(messageTagName, messageCode)
        End Function

        Public Sub Reset() Implements ILonService.Reset
            m_Device.Reset()
        End Sub

        Public Function IsFeatureSupported(feature As ServerFeature) As Boolean Implements ILonService.IsFeatureSupported
            ' CType throws InvalidCastException when the object server is not a LonObjectServer,
            ' instead of returning False. A server of Nothing stays Nothing after the cast, and
            ' the call then throws NullReferenceException.
            Return CType(m_Device.ObjectServer, LonObjectServer).IsFeatureSupported(feature)
        End Function
    End Class
End Namespace
