Imports Braretix.Network.Data.Lon.Drf

Namespace Configuration.ShortStack
    ''' <summary>
    ''' Returns the general TreeNodeBase type, not a specific node subtype.
    ''' </summary>
    Public Interface IShortStackCommonResource

        ''' <summary>
        ''' Retreives the value node 
        ''' </summary>
        Function GetValueNode() As TreeNodeBase

    End Interface
End Namespace
