Imports Braretix.Shared.Properties

Namespace Configuration.ShortStack
    ''' <summary>
    '''   Mark resources that host associations to common RALNEZO File I/O resource
    ''' </summary>
    Public Interface ICommonResourceAssociation

        ''' <summary>
        '''   Get the resource name used for the common file declarations
        ''' </summary>
        ''' <returns>Resource Name</returns>
        Function GetCommonResourceName() As String

    End Interface

End Namespace
