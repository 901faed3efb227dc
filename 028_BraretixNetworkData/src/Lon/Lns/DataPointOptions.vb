Namespace Lon.Lns
''' <summary>
''' Data Point Options.
''' </summary>
''' <remarks></remarks>
Public Enum DataPointOptions
    ''' <summary>
    ''' Item is not set as a configuration property.
    ''' </summary>
    ''' <remarks></remarks>
    NotAConfigurationProperty = -1
    ''' <summary>
    ''' Normal Option.
    ''' </summary>
    ''' <remarks></remarks>
    Normal = 0
    ''' <summary>
    ''' From Device Option.
    ''' </summary>
    ''' <remarks></remarks>
    FromDevice = 1
    ''' <summary>
    ''' Item is only present in database.
    ''' </summary>
    ''' <remarks></remarks>
    DatabaseOnly = 2
    ''' <summary>
    ''' NotAConfigurationProperty is -1, so zero stays Normal, which is the value of an unset field.
    ''' </summary>
    [TypeDefaultValue] = 3
End Enum
End Namespace
