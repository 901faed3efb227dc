Namespace Lon.AX

    ''' <summary>
    ''' Marks the entities of an AX (Niagara) object server.
    ''' </summary>
    Public Interface IAXEntity
    End Interface

    ''' <summary>
    ''' How an AXDeviceCollectionLoader selects the devices it loads.
    ''' </summary>
    Public Enum AXDeviceCollectionLoaderType
        Folder
        ProgramId
    End Enum

End Namespace
