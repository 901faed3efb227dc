Imports Braretix.Network.Data.Lon.Drf

Namespace Lon
    ''' <summary>
    ''' Represents a network object (for example: Device, network variable, config parameter ...).
    ''' </summary>
    Public Interface ILonMarkObject
        Inherits ILonObject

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
