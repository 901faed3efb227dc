' Abstract base for a LON network owned by a LonObjectServer: it fixes the open/close protocol,
' the binding helpers and a device lookup, and leaves opening, closing, transactions, file
' transfer and binding changes to derived classes. Open and Close check IsOpen and call
' InternalOpen or InternalClose, then raise NetworkOpened or NetworkClosed, switching to the
' object server's synchronizer thread when one requires it. Every bind and unbind overload turns
' its arguments into a list of binding actions and makes a single ModifyNetworkVariableBindings
' call, so derived classes handle all binding changes in one place.
Imports Braretix.Network.Data.Lon.Drf

Namespace Lon
Public MustInherit Class LonNetwork
Inherits Network

    Private m_InTransaction As Boolean

    Protected Sub New(ByVal owner As LonObjectServer)
        MyBase.New(owner)
    End Sub

#Region " Properties "

    Public MustOverride ReadOnly Property IsOpen As Boolean

    Public ReadOnly Property InTransaction() As Boolean
        Get
            Return Me.m_InTransaction
        End Get
    End Property

    ''' <summary>
    ''' Appends this network's segment to the owner's path and trims leading slashes, so an owner
    ''' with an empty path, as LonObjectServer returns, yields Networks:ProgrammaticName="X" rather
    ''' than a path starting with "/"; without an owner the result is an empty string.
    ''' </summary>
    Public Overrides ReadOnly Property QueryPath As String
        Get
            If Me.Owner Is Nothing Then
                Return String.Empty
            End If
            Return (Me.Owner.QueryPath & "/Networks:ProgrammaticName=""" & Me.ProgrammaticName & """").TrimStart("/")
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Occurs when this network is opened.
    ''' </summary>
    Public Event NetworkOpened(ByVal sender As Object, ByVal e As EventArgs)

    ''' <summary>
    ''' Occurs when this network is closed.
    ''' </summary>
    Public Event NetworkClosed(ByVal sender As Object, ByVal e As EventArgs)

#Region " Methods "

    ''' <summary>
    ''' Opens connection with this network.
    ''' </summary>
    Public Sub Open()
        ' Calling Open on an open network does nothing and raises no event; the event follows
        ' InternalOpen, so an exception from InternalOpen means no NetworkOpened is raised.
        If Not Me.IsOpen Then
            Me.InternalOpen()

            Me.OnNetworkOpened(EventArgs.Empty)
        End If
    End Sub


    ''' <summary>
    ''' When overridden in a derived class, opens this network.
    ''' </summary>
    Protected MustOverride Sub InternalOpen()

    ''' <summary>
    ''' Closes connection with this network.
    ''' </summary>
    Public Sub Close()
        ' Mirrors Open: a closed network is left alone, and NetworkClosed is raised only after
        ' InternalClose returns.
        If Me.IsOpen Then
            Me.InternalClose()

            Me.OnNetworkClosed(EventArgs.Empty)
        End If
    End Sub

    ''' <summary>
    ''' When overridden in a derived class, closes this network.
    ''' </summary>
    Protected MustOverride Sub InternalClose()

    ''' <summary>
    ''' Because Close is skipped when the network is already closed, ReOpen on a closed network just
    ''' opens it.
    ''' </summary>
    Public Sub ReOpen()
        Me.Close()
        Me.Open()
    End Sub

    Public MustOverride Sub StartTransaction()
    Public MustOverride Sub CancelTransaction()
    Public MustOverride Sub CommitTransaction()

    Private Delegate Sub NetworkOpenCloseCallback(ByVal e As EventArgs)

    Protected Overridable Sub OnNetworkClosed(ByVal e As EventArgs)
        ' When the synchronizer needs a thread switch, this same method is invoked again through
        ' it, where InvokeRequired is false, so the event is raised on that thread; without a
        ' synchronizer it is raised on the caller's thread.
        If Me.ObjectServer.Synchronizer IsNot Nothing AndAlso Me.ObjectServer.Synchronizer.InvokeRequired Then
            Me.ObjectServer.Synchronizer.Invoke(New NetworkOpenCloseCallback(AddressOf Me.OnNetworkClosed), New Object() {e})
        Else
            RaiseEvent NetworkClosed(Me, e)
        End If
    End Sub

    Protected Overridable Sub OnNetworkOpened(ByVal e As EventArgs)
        If Me.ObjectServer.Synchronizer IsNot Nothing AndAlso Me.ObjectServer.Synchronizer.InvokeRequired Then
            Me.ObjectServer.Synchronizer.Invoke(New NetworkOpenCloseCallback(AddressOf Me.OnNetworkOpened), New Object() {e})
        Else
            RaiseEvent NetworkOpened(Me, e)
        End If
    End Sub

    Public Sub BindNetworkVariables(ByVal sourceNvIdentifier As NetworkVariableIdentifier, ByVal destinationNvIdentifier As NetworkVariableIdentifier, ByVal bindingInfo As NetworkVariableBindingInfo)
        Me.ModifyNetworkVariableBindings(New List(Of NetworkVariableBindingAction) From {New AddNetworkVariableBindingAction(sourceNvIdentifier, destinationNvIdentifier, bindingInfo)})
    End Sub

    ''' <summary>
    ''' Produces one add action per destination, all sharing the same source and binding info, and
    ''' submits them in one call; an empty destination list submits an empty collection.
    ''' </summary>
    Public Sub BindNetworkVariables(ByVal sourceNvIdentifier As NetworkVariableIdentifier, ByVal destinationNvIdentifiers As List(Of NetworkVariableIdentifier), ByVal bindingInfo As NetworkVariableBindingInfo)
        Dim actions As New List(Of NetworkVariableBindingAction)

        For Each nvIdentifier As NetworkVariableIdentifier In destinationNvIdentifiers
            actions.Add(New AddNetworkVariableBindingAction(sourceNvIdentifier, nvIdentifier, bindingInfo))
        Next

        Me.ModifyNetworkVariableBindings(actions)
    End Sub

    Public Sub UnbindNetworkVariables(ByVal sourceNvIdentifier As NetworkVariableIdentifier, ByVal destinationNvIdentifier As NetworkVariableIdentifier)
        Me.ModifyNetworkVariableBindings(New List(Of NetworkVariableBindingAction) From {New RemoveNetworkVariableBindingAction(sourceNvIdentifier, destinationNvIdentifier)})
    End Sub

    Public Sub UnbindNetworkVariables(ByVal sourceNvIdentifier As NetworkVariableIdentifier, ByVal destinationNvIdentifiers As List(Of NetworkVariableIdentifier))
        Dim actions As New List(Of NetworkVariableBindingAction)

        For Each nvIdentifier As NetworkVariableIdentifier In destinationNvIdentifiers
            actions.Add(New RemoveNetworkVariableBindingAction(sourceNvIdentifier, nvIdentifier))
        Next

        Me.ModifyNetworkVariableBindings(actions)
    End Sub

    Public MustOverride Sub WriteFtpDataToDevices(transfer As FileTransfer, ParamArray devices() As LonDevice)

    Public MustOverride Sub ReadFtpDataFromDevice(transfer As FileTransfer, device As LonDevice)

    Public MustOverride Sub ModifyNetworkVariableBindings(actions As ICollection(Of NetworkVariableBindingAction))

    ''' <summary>
    ''' Searches the devices held directly by the network first, then each folder in order through
    ''' that folder's own lookup, returning the first device whose subnet and node IDs both match,
    ''' or Nothing when none does.
    ''' </summary>
    Public Function GetDeviceFromSubnetNodeId(ByVal subnetId As Integer, ByVal nodeId As Integer) As LonDevice
        For Each device As LonDevice In Me.Devices
            If device.SubnetId = subnetId AndAlso device.NodeId = nodeId Then
                Return device
            End If
        Next

        For Each folder As LonDeviceFolder In Me.DeviceFolders
            Dim device As LonDevice = folder.GetDeviceFromSubnetNodeId(subnetId, nodeId)

            If device IsNot Nothing Then
                Return device
            End If
        Next

        Return Nothing
    End Function

#End Region

End Class
End Namespace
