' Defines the base for watching one device's message tag for a set of message codes, plus the
' event data passed when an update arrives. Derived classes supply start and stop logic and the
' hooks that act when a code is added or removed. The base class keeps the code list and drops
' duplicate or unknown codes before calling those hooks. Updates reported through OnUpdateReceived
' are marshalled to the object server's synchronizer thread when one is present, and then raised
' as UpdateReceived.
Namespace Lon
    Public MustInherit Class MessageTagMonitor

        Private m_MessageTagName As String
        Private m_Device As LonDevice
        ''' <summary>
        ''' Holds the live list of codes; m_ReadOnlyCodes is a wrapper over this same list, not a
        ''' copy.
        ''' </summary>
        Private m_RegisteredMessageCodes As List(Of Integer)
        Private m_ReadOnlyCodes As ObjectModel.ReadOnlyCollection(Of Integer)

        Public MustOverride Sub StartMonitoring()
        Public MustOverride Sub StopMonitoring()
        Protected MustOverride Sub InternalRegisterMessageCode(ByVal code As Integer)
        Protected MustOverride Sub InternalUnRegisterMessageCode(ByVal code As Integer)

        Public ReadOnly Property Device() As LonDevice
            Get
                Return m_Device
            End Get
        End Property

        Public ReadOnly Property MessageTagName() As String
            Get
                Return m_MessageTagName
            End Get
        End Property

        ''' <summary>
        ''' The wrapper is created once, on first access, and shows later registrations and removals
        ''' as they happen.
        ''' </summary>
        Public ReadOnly Property RegisteredMessageCodes() As ObjectModel.ReadOnlyCollection(Of Integer)
            Get
                If m_ReadOnlyCodes Is Nothing Then
                    m_ReadOnlyCodes = New ObjectModel.ReadOnlyCollection(Of Integer)(m_RegisteredMessageCodes)
                End If
                Return m_ReadOnlyCodes
            End Get
        End Property

        Public Event UpdateReceived As UpdateReceivedEventHandler

        ''' <summary>
        ''' The initial code is recorded in the list only; InternalRegisterMessageCode is not called
        ''' for it.
        ''' </summary>
        Protected Sub New(ByVal device As LonDevice, ByVal messageTagName As String, ByVal messageCode As Integer)
            m_Device = device
            m_MessageTagName = messageTagName
            m_RegisteredMessageCodes = New List(Of Integer)
            m_RegisteredMessageCodes.Add(messageCode)
        End Sub

        ''' <summary>
        ''' A code already in the list is ignored, so the derived hook runs only when the set
        ''' actually grows.
        ''' </summary>
        Public Sub RegisterMessageCode(ByVal code As Integer)
            If m_RegisteredMessageCodes.Contains(code) Then Return
            m_RegisteredMessageCodes.Add(code)
            InternalRegisterMessageCode(code)
        End Sub

        ''' <summary>
        ''' Unknown codes are ignored, so the derived hook runs only for codes that were registered.
        ''' </summary>
        Public Sub UnRegisterMessageCode(ByVal code As Integer)
            If Not m_RegisteredMessageCodes.Contains(code) Then Return
            m_RegisteredMessageCodes.Remove(code)
            InternalUnRegisterMessageCode(code)
        End Sub

        Private Delegate Sub UpdateReceivedCallback(ByVal e As MessageTagUpdateReceivedEventArgs)

        ''' <summary>
        ''' When the synchronizer reports that invoke is required, this method calls itself again
        ''' through the synchronizer. That second call then raises UpdateReceived, so handlers run
        ''' on the synchronizer's thread; with no synchronizer, the event is raised on the calling
        ''' thread.
        ''' </summary>
        Protected Overridable Sub OnUpdateReceived(ByVal e As MessageTagUpdateReceivedEventArgs)
            If Me.Device.ObjectServer.Synchronizer IsNot Nothing AndAlso Me.Device.ObjectServer.Synchronizer.InvokeRequired Then
                Me.Device.ObjectServer.Synchronizer.Invoke(New UpdateReceivedCallback(AddressOf OnUpdateReceived), New Object() {e})
            Else
                RaiseEvent UpdateReceived(Me, e)
            End If
        End Sub

        Public Delegate Sub UpdateReceivedEventHandler(ByVal sender As Object, ByVal e As MessageTagUpdateReceivedEventArgs)

    End Class

    Public Class MessageTagUpdateReceivedEventArgs
        Inherits EventArgs

        Private m_Device As LonDevice
        Private m_MessageCode As Integer

        Private m_RawValue As Byte()

        Public ReadOnly Property Device() As LonDevice
            Get
                Return m_Device
            End Get
        End Property

        Public ReadOnly Property RawValue() As Byte()
            Get
                Return m_RawValue
            End Get
        End Property

        Public ReadOnly Property MessageCode() As Integer
            Get
                Return m_MessageCode
            End Get
        End Property

        ''' <summary>
        ''' rawValue is accepted as Array but must be a Byte array, or the DirectCast throws
        ''' InvalidCastException.
        ''' </summary>
        Public Sub New(ByVal device As LonDevice, ByVal rawValue As Array, ByVal messageCode As Integer)
            m_Device = device
            m_MessageCode = messageCode
            m_RawValue = DirectCast(rawValue, Byte())
        End Sub

    End Class
End Namespace
