Namespace Configuration.IP2
    ''' <summary>
    ''' Interface implemented by an object capable of providing a device favorite path.
    ''' </summary>
    Public Interface IIP2FavoriteUriProvider
        ''' <summary>
        ''' Gets the device favorite path for this object.
        ''' </summary>
        Function GetFavoriteAbsoluteUri() As String
    End Interface
End Namespace
