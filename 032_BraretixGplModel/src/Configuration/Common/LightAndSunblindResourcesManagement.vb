Namespace Configuration.Common
''' <summary>
''' Enumerates the possible types of resources management for Light and Sunblind objects.
''' </summary>
Public Enum LightAndSunblindResourcesManagement
    ''' <summary>
    ''' System is zero, so it is the default value of an uninitialized field.
    ''' </summary>
    System = 0
    User = 1
End Enum
End Namespace
