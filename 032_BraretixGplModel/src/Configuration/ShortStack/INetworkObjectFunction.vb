Namespace Configuration.ShortStack
    ''' <summary>
    ''' A function carried out through a LonMark object of the device.
    ''' </summary>
    Public Interface INetworkObjectFunction

        ''' <summary>
        ''' Gets the name of the LonMark object that carries the function.
        ''' </summary>
        ReadOnly Property LmoName As String

    End Interface
End Namespace
