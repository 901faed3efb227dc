Namespace Configuration.IP

    ''' <summary>
    ''' A request sent to the controller failed.
    ''' </summary>
    Public Class DeviceRequestException
        Inherits Exception

    End Class

End Namespace
