Imports Braretix.Shared.Identity

Namespace Configuration.Import
    ''' <summary>
    ''' An object listed by an import handler, that can be imported into the project.
    ''' </summary>
    Public Interface IObjectImportInfo
        Inherits ISimpleIdentification
    End Interface

    ''' <summary>
    ''' A device resource listed by an import handler.
    ''' </summary>
    Public Interface IResourceImportInfo
        Inherits IObjectImportInfo

        Property Description As String

    End Interface
End Namespace
