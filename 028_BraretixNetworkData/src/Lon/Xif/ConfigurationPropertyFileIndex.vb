Namespace Lon.Xif
''' <summary>
''' Storage of a configuration property.
''' </summary>
''' <remarks></remarks>
Public Enum ConfigurationPropertyFileIndex
    ''' <summary>
    ''' Codes 0 to 2 match the variable kinds 0 to 2 of ConfigurationPropertyType.
    ''' </summary>
    Nci = 0
    ReadAndWrite = 1
    [ReadOnly] = 2
End Enum
End Namespace
