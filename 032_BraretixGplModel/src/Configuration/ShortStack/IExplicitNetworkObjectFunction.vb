Imports Braretix.Network.Data.Lon

Namespace Configuration.ShortStack
    ''' <summary>
    ''' A LonMark object function that names the network variable it goes through.
    ''' </summary>
    Public Interface IExplicitNetworkObjectFunction
        Inherits INetworkObjectFunction

        ''' <summary>
        ''' Gets the programmatic name of the network variable.
        ''' </summary>
        ReadOnly Property NetworkVariableName As String

        ''' <summary>
        ''' Gets the network variable of the device.
        ''' </summary>
        Function GetNetworkVariable() As INetworkVariable

    End Interface
End Namespace
