Namespace Lon.Xif
''' <summary>
''' Scope of a configuration property.
''' </summary>
''' <remarks></remarks>
Public Enum ConfigPropertyObjectScope
    ''' <summary>
    ''' ConfigurationPropertyDimension.ObjectScope links to this type through these explicit codes 0
    ''' to 2.
    ''' </summary>
    Device = 0
    [Object] = 1
    Variable = 2
End Enum
End Namespace
