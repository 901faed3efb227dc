Namespace Lon.Drf

    ''' <summary>
    ''' A resource file held by an <see cref="LdrfCatalog"/>, opened through the LonMark resource
    ''' library under a file handle.
    ''' </summary>
    Friend Interface ILdrfFile
        ReadOnly Property Catalog As LdrfCatalog
        ReadOnly Property Handle As Integer
    End Interface

End Namespace
