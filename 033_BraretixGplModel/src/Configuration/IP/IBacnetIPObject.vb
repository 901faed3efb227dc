Namespace Configuration.IP

    ''' <summary>
    ''' Marks a block that stands for a BACnet object of an IP controller.
    ''' </summary>
    Public Interface IBacnetIPObject
    End Interface

End Namespace
