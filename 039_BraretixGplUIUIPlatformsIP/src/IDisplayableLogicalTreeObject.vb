''' <summary>
''' Lets logical tree items expose the tree resource they belong to.
''' </summary>
Public Interface IDisplayableLogicalTreeObject
    ''' <summary>
    ''' Return the resource
    ''' </summary>
    ReadOnly Property TreeResource() As Global.Braretix.Gpl.Model.Configuration.IP.LogicalTreeResource

End Interface
