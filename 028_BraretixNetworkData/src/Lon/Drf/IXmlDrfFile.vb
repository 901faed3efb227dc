Namespace Lon.Drf

    ''' <summary>
    ''' A DRF file read from XML, as kept by its XmlCatalog.
    ''' </summary>
    Friend Interface IXmlDrfFile

        ReadOnly Property Catalog() As XmlCatalog

        ReadOnly Property Scope() As FileScope

        ReadOnly Property ProgramId() As ProgramIdInfo

        ReadOnly Property Name() As String

        Function GetFileImplementation(Of T As DrfFile)() As T

    End Interface

    ''' <summary>
    ''' Kind of a file of a DRF set.
    ''' </summary>
    Public Enum FileType
        WildCard
        Type
        Format
        FunctionalProfile
        LanguageResource
    End Enum

    ''' <summary>
    ''' Marks the files of a DRF file set.
    ''' </summary>
    Public Interface IDrfSetElement
    End Interface

End Namespace
