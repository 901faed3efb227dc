' Abstract folder of LON devices that supplies its query path and looks up a device by subnet and
' node address. The lookup checks this folder's own devices before recursing depth-first into each
' child folder in order.
Namespace Lon
Public MustInherit Class LonDeviceFolder
    Inherits DeviceFolder

#Region "Public Properties"
    Public Overrides ReadOnly Property QueryPath() As String
        Get
            If Me.Owner Is Nothing Then
                Return String.Empty
            End If

            ' Builds the path the same way as LonDevice.QueryPath, with a DeviceFolders segment
            ' instead of Devices.
            Return String.Concat(Me.Owner.QueryPath, "/DeviceFolders:ProgrammaticName=""", Me.ProgrammaticName, """").TrimStart("/"c)
        End Get
    End Property
#End Region

#Region "Remove Methods"
    Public MustOverride Sub RemoveDevice(ByVal device As LonDevice)
#End Region

    Protected Sub New(ByVal owner As IDeviceFolderContainer)
        MyBase.New(owner)
    End Sub

#Region "Public Methods"
    Public Function GetDeviceFromSubnetNodeId(ByVal subnetId As Integer, ByVal nodeId As Integer) As LonDevice
        ' Look if our devices match
        For Each device As LonDevice In Devices
            ' Both subnet and node must match; the first matching device is returned.
            If device.SubnetId = subnetId AndAlso device.NodeId = nodeId Then
                Return device
            End If
        Next

        Dim retVal As LonDevice

        ' Look in our devices folders
        For Each folder As LonDeviceFolder In DeviceFolders
            ' Depth-first: a match anywhere in an earlier child folder is returned before later
            ' folders are searched.
            retVal = folder.GetDeviceFromSubnetNodeId(subnetId, nodeId)

            If retVal IsNot Nothing Then
                Return retVal
            End If
        Next

        Return Nothing
    End Function
#End Region
End Class
End Namespace
