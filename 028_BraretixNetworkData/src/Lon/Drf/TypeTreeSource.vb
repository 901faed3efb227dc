Namespace Lon.Drf
''' <summary>
''' NetworkVariable is implicitly 1, one more than ConfigurationProperty.
''' </summary>
Public Enum TypeTreeSource
    ConfigurationProperty = 0
    NetworkVariable
    ' The configuration property tree holds the full type; some callers name it so.
    FullType = ConfigurationProperty
End Enum
End Namespace
