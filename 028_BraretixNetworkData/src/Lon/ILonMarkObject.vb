Imports Braretix.Network.Data.Lon.Drf

Namespace Lon
    ''' <summary>
    ''' Represents a network object (for example: Device, network variable, config parameter ...).
    ''' </summary>
    Public Interface ILonMarkObject
        Inherits ILonObject

#Region "Properties"
        ''' <summary>
        ''' Gets the index of the object in the device.
        ''' </summary>
        ReadOnly Property Index As Integer
        ''' <summary>
        ''' Gets the status of the object.
        ''' </summary>
        ReadOnly Property Status As LonMarkObjectStatus
#End Region

#Region "Methods"
        ''' <summary>
        ''' Sends a request to this object.
        ''' </summary>
        ''' <param name="request">The request to send.</param>
        Sub SendRequest(request As ObjectRequest)
        ''' <summary>
        ''' Refresh the entire status for a given object.
        ''' </summary>
        Sub RefreshStatus()
#End Region

    End Interface
End Namespace
