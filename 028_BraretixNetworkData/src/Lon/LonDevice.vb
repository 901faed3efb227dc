' Abstract base for a LON network device. Subclasses supply its state, identity, object and
' variable collections and raw messaging. The base adds operations that walk its LonMark objects
' and device-level network variables (save, cancel, change detection, measurement system,
' defaults), file transfers routed through the owning LonNetwork, retried explicit messages, and
' clock access through the object with type index 3300. State refreshes are serialized with a
' private lock, so an overlapping refresh is dropped rather than queued. State-change events are
' marshalled to the object server's synchronizer thread when one requires it.
Imports RALNEZO.Shared.v1
Imports Braretix.Shared.Logging
Imports System.Threading

Namespace Lon
Public MustInherit Class LonDevice
    Inherits Device

#Region "Constants"
    Public Const MaximumFtpTransactionSize = 65520
#End Region

#Region "Private Members"
    Private m_SubnetId As Integer
    Private m_NodeId As Integer
    ''' <summary>
    ''' Guards InternalRefreshState; RefreshState and its background path take it with TryEnter, so
    ''' a busy lock makes the call return without refreshing.
    ''' </summary>
    Private m_StateLock As Object = New Object()
    Private Delegate Sub DeviceStateChangedCallback(ByVal e As DeviceStateChangedEventArgs)
#End Region

#Region "Public Events"
    Public Event DeviceStateChanged(ByVal sender As Object, ByVal e As DeviceStateChangedEventArgs)
#End Region

#Region "Public Properties"
    Public MustOverride Property State() As DeviceState

    Public MustOverride ReadOnly Property Commissionned() As Boolean

    Public MustOverride Property NeuronId() As String

    Public MustOverride ReadOnly Property ProgramId() As ProgramIdInfo

    Public MustOverride ReadOnly Property LonMarkObjects() As GenericNetworkObjectCollection(Of LonMarkObject)

    Public MustOverride ReadOnly Property NetworkVariables() As GenericNetworkObjectCollection(Of NetworkVariable)

    ''' <summary>
    ''' True as soon as any LonMark object or device-level network variable reports a change;
    ''' objects are checked first and the scan stops at the first hit.
    ''' </summary>
    Public ReadOnly Property ValueChanged() As Boolean
        Get
            For Each lmo As LonMarkObject In LonMarkObjects
                If lmo.ValueChanged Then
                    Return True
                End If
            Next

            For Each nv As NetworkVariable In NetworkVariables
                If nv.IsValueChanged Then
                    Return True
                End If
            Next

            Return False
        End Get
    End Property

    Public ReadOnly Property SubSystem() As LonDeviceFolder
        Get
            ' Nothing when the device is owned by anything other than a LonDeviceFolder.
            If TypeOf (Me.Owner) Is LonDeviceFolder Then
                Return CType(Me.Owner, LonDeviceFolder)
            End If

            Return Nothing
        End Get
    End Property

    Public Overrides ReadOnly Property QueryPath() As String
        Get
            If Me.Owner Is Nothing Then
                Return String.Empty
            End If

            ' With an owner path of "Net", a device named "Ahu1" yields
            ' Net/Devices:ProgrammaticName="Ahu1"; an empty owner path leaves a leading slash that
            ' TrimStart removes.
            Return String.Concat(Me.Owner.QueryPath, "/Devices:ProgrammaticName=""", Me.ProgrammaticName, """").TrimStart("/"c)
        End Get
    End Property

    Public Property SubnetId() As Integer
        Get
            Return m_SubnetId
        End Get
        Friend Set(ByVal value As Integer)
            m_SubnetId = value
        End Set
    End Property

    Public Property NodeId() As Integer
        Get
            Return m_NodeId
        End Get
        Friend Set(ByVal value As Integer)
            m_NodeId = value
        End Set
    End Property
#End Region

#Region "Abstract Methods"
    Public MustOverride Sub LoadImage(ByVal filePath As String)

    Public MustOverride Function SendMessage(ByVal message As ExplicitMessage) As ExplicitMessage

    Public MustOverride Function CreateMessageTagMonitor(ByVal messageTagName As String, ByVal messageCode As Integer) As MessageTagMonitor

    Public MustOverride Function CreateMultipleConfigurationPropertyManager() As MultipleConfigurationPropertyManager

    Protected MustOverride Sub InternalRefreshState()

    Public MustOverride Sub Reset()

    Public MustOverride Sub Commission(ByVal neuronId As String, ByVal programId As ProgramIdInfo)

    Public MustOverride Sub Decommission()

    Public MustOverride Function GetSnvtDescriptorTable() As SnvtDescriptorTable
#End Region

#Region "Constructor"
    Protected Sub New(ByVal owner As IDeviceContainer)
        MyBase.New(owner)
        ' Every LON device registers its LonDeviceService at construction, before any subclass
        ' code runs.
        AddService(New LonDeviceService(Me))
    End Sub
#End Region

#Region "Virtual Methods"
    Public Overridable Sub InitializeFromDeviceTemplate(ByVal templateFileXml As String)
        ' Nothing to do here
    End Sub
#End Region

#Region "Public Methods"
    Public Sub WriteFtpFile(ByVal transfer As FileTransfer)
        ' The network performs the transfer; this device is passed as a one-element target array.
        CType(Network, LonNetwork).WriteFtpDataToDevices(transfer, New LonDevice() {Me})
    End Sub

    Public Sub WriteFtpFile(ByVal fileIndex As Integer, ByVal startPosition As Integer, ByVal data As Byte())
        Dim transfer = New FileTransfer()

        transfer.Data = data
        transfer.FileIndex = fileIndex
        transfer.StartPosition = startPosition

        WriteFtpFile(transfer)
    End Sub

    Public Sub ReadFtpFile(ByVal transfer As FileTransfer)
        Dim targetNetwork = CType(Me.Network, LonNetwork)
        targetNetwork.ReadFtpDataFromDevice(transfer, Me)
    End Sub

    Public Function ReadFtpFile(ByVal fileIndex As Integer, ByVal startPosition As Integer, ByVal length As Integer) As Byte()
        Dim transfer = New FileTransfer()

        transfer.FileIndex = fileIndex
        transfer.StartPosition = startPosition
        transfer.ReadBufferLength = length

        ' The network reads into the same transfer object, so its Data holds the bytes afterwards.
        ReadFtpFile(transfer)

        Return transfer.Data
    End Function

    Public Sub Save()
        ' Each LonMark object is saved first, then each device-level network variable; Cancel and
        ' the other walks below use the same order.
        For Each lmo As LonMarkObject In Me.LonMarkObjects
            lmo.Save()
        Next

        For Each nv As NetworkVariable In Me.NetworkVariables
            nv.Save()
        Next
    End Sub

    Public Sub Cancel()
        For Each lmo As LonMarkObject In Me.LonMarkObjects
            lmo.Cancel()
        Next

        For Each nv As NetworkVariable In Me.NetworkVariables
            nv.Cancel()
        Next
    End Sub

    Public Function SendMessage(ByVal message As ExplicitMessage, ByVal retryCount As Integer, ByVal retryTimer As Integer) As ExplicitMessage
        Dim response As ExplicitMessage = Nothing

        ' Zero or a negative retryCount skips the loop, so nothing is sent and Nothing is
        ' returned.
        For i As Integer = 0 To retryCount - 1
            Try
                response = SendMessage(message)
            Catch ex As Exception When i < retryCount - 1
                Threading.Thread.Sleep(retryTimer)
                Continue For
            End Try
            ' Reached only after a successful send, ending the retries.
            Exit For
        Next

        Return response
    End Function

    Public Function SendMessage(ByVal direction As ExplicitMessageType, ByVal messageId As ExplicitMessageCode, ByVal data As Byte()) As ExplicitMessage
        Return SendMessage(New ExplicitMessage(direction, messageId, data))
    End Function

    Public Overrides Sub ChangeMeasurementSystem(newSystem As MeasurementSystem)
        For Each lmo As LonMarkObject In Me.LonMarkObjects
            lmo.ChangeMeasurementSystem(newSystem)
        Next

        For Each nv As NetworkVariable In Me.NetworkVariables
            nv.ChangeMeasurementSystem(newSystem)
        Next
    End Sub

    Protected Sub OnDeviceStateChanged(ByVal e As DeviceStateChangedEventArgs)
        ' Check if synchronizer available and if we need to invoke
        If (ObjectServer.Synchronizer IsNot Nothing AndAlso ObjectServer.Synchronizer.InvokeRequired) Then
            ' Yes, we need to invoke the callback
            ObjectServer.Synchronizer.Invoke(New DeviceStateChangedCallback(AddressOf OnDeviceStateChanged), New Object() {e})

            ' We are done
            Exit Sub
        End If

        RaiseEvent DeviceStateChanged(Me, e)
    End Sub

    Public Sub RefreshState()
        ' Without an object server no refresh is attempted.
        If ObjectServer Is Nothing Then
            Exit Sub
        End If

        ' A refresh already in progress on another thread causes this call to be skipped.
        If Monitor.TryEnter(m_StateLock) Then

            Try
                ' Refresh state
                InternalRefreshState()
            Finally
                Monitor.Exit(m_StateLock)
            End Try
        End If
    End Sub

    Public Sub RefreshStateInBackground()
        ThreadPool.QueueUserWorkItem(AddressOf OnRefreshStateInBackground, Nothing)
    End Sub

    Private Sub OnRefreshStateInBackground(ByVal state As Object)
        ' The lock is taken here and again inside RefreshState; Monitor is reentrant on the same
        ' thread, so the inner TryEnter succeeds and the refresh runs.
        If Monitor.TryEnter(m_StateLock) Then
            Try
                ' Invoke refresh states
                RefreshState()
            Finally
                Monitor.Exit(m_StateLock)
            End Try
        End If
    End Sub

    Public Sub Commission()
        ' The parameterless and single-argument overloads fill the missing values from the
        ' device's current NeuronId and ProgramId.
        Commission(Me.NeuronId, Me.ProgramId)
    End Sub

    Public Sub Commission(ByVal neuronId As String)
        Commission(neuronId, Me.ProgramId)
    End Sub

    Public Overrides Function GetDateTime() As Date
        Dim firstLmo = CType(GetEntityFromQuery("LonMarkObjects:TypeIndex=3300"), LonMarkObject)

        If firstLmo Is Nothing Then
            ' Nothing here yields the default Date value, not an error.
            Return Nothing
        End If

        Dim nv = firstLmo.NetworkVariables("nvoTimeDate")

        ' Reads the current value from the device before the fields are used.
        nv.Refresh()

        ' The Date constructor throws if a field read back is outside its valid range, such as
        ' month 0.
        Dim currentDate = New Date(CInt(nv.RootFieldNode.Nodes("year").Value), _
                                   CInt(nv.RootFieldNode.Nodes("month").Value), _
                                   CInt(nv.RootFieldNode.Nodes("day").Value), _
                                   CInt(nv.RootFieldNode.Nodes("hour").Value), _
                                   CInt(nv.RootFieldNode.Nodes("minute").Value), _
                                   CInt(nv.RootFieldNode.Nodes("second").Value))

        Return currentDate
    End Function

    Public Sub SetDateTime(ByVal currentDate As Date)
        Dim firstLmo = CType(GetEntityFromQuery("LonMarkObjects:TypeIndex=3300"), LonMarkObject)

        If firstLmo Is Nothing Then
            Exit Sub
        End If

        ' The time is written through the input variable nviTimeSet, while GetDateTime reads the
        ' output nvoTimeDate.
        Dim nv = firstLmo.NetworkVariables("nviTimeSet")

        nv.RootFieldNode.Nodes("year").Value = currentDate.Year
        nv.RootFieldNode.Nodes("month").Value = currentDate.Month
        nv.RootFieldNode.Nodes("day").Value = currentDate.Day
        nv.RootFieldNode.Nodes("hour").Value = currentDate.Hour
        nv.RootFieldNode.Nodes("minute").Value = currentDate.Minute
        nv.RootFieldNode.Nodes("second").Value = currentDate.Second

        ' Saving pushes the six field values to the device together.
        nv.Save()
    End Sub

    Public Overrides Function IsCompatibleWith(ByVal device As IDevice) As Boolean
        ' Any object that is not a LonDevice, including Nothing, is incompatible.
        If (Not TypeOf (device) Is LonDevice) Then
            Return False
        End If

        ' Make sure program id strings match
        Return Me.ProgramId.ProgramId = CType(device, LonDevice).ProgramId.ProgramId
    End Function

    Public Function GetNetworkVariableFromIndex(ByVal index As Integer) As NetworkVariable
        ' Device-level variables are searched before those of each LonMark object; the first
        ' variable with a matching Index wins.
        For Each nv As NetworkVariable In NetworkVariables
            If nv.Index = index Then
                Return nv
            End If
        Next

        For Each lmo As LonMarkObject In LonMarkObjects
            For Each nv As NetworkVariable In lmo.NetworkVariables
                If nv.Index = index Then
                    Return nv
                End If
            Next
        Next

        Return Nothing
    End Function

    Public Overridable Sub ResetConfigurationPropertiesToDefaultValue()
        For Each lmo As LonMarkObject In LonMarkObjects
            lmo.ResetConfigurationPropertiesToDefaultValue()
        Next

        For Each nv As NetworkVariable In NetworkVariables
            nv.ResetConfigurationPropertiesToDefaultValue()
        Next
    End Sub
#End Region
End Class
End Namespace
