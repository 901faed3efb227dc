Namespace Lon.Drf
''' <summary>
''' NetworkVariable is implicitly 1, one more than ConfigurationProperty.
''' </summary>
Public Enum TypeTreeSource
    ConfigurationProperty = 0
    NetworkVariable
End Enum
End Namespace
