Imports Braretix.Network.Data.Lon

Namespace Configuration.ShortStack
    ''' <summary>
    ''' Interface for objects that are host to non-fonbloc/complex NVs and need to have their NVs names (specially aliases)
    ''' changed upon user action. This allow SNVT/ minor version update easier.
    ''' </summary>
    Public Interface INetworkVariableChangeableName

        ''' <summary>
        ''' Used to write or update the nv name for complex NVs.
        ''' It will try to find and update the affected resources if any.
        ''' </summary>
        ''' <param name="sync">Forces the syncronization of the affected resources</param>
        Sub WriteNetworkVariableNames(sync As Boolean)

        ''' <summary>
        ''' Get the list of network variables and their expected names if any
        ''' </summary>
        Function GetNetworkVariablesWithNames() As Dictionary(Of INetworkVariable, String)

        'Needed for changing NVs names that are in a dictionary
        Property ManualNetworkName As Boolean

    End Interface

End Namespace
