Namespace Configuration.Common
''' <summary>
''' Indicates whether a feature (Device, Area) supports the configuration with a SmartVue Scene.
''' </summary>
<AttributeUsage(AttributeTargets.All, AllowMultiple:=False)> _
Public Class SupportsSmartVueSceneConfigurationAttribute
    Inherits Attribute

    Private _IsSupported As Boolean

    Public ReadOnly Property IsSupported As Boolean
        Get
            Return _IsSupported
        End Get
    End Property
    ''' <summary>
    ''' Applying the attribute without an argument marks the feature as supported.
    ''' </summary>
    Public Sub New()
        MyClass.New(True)
    End Sub

    Public Sub New(isSupported As Boolean)
        _IsSupported = isSupported
    End Sub
End Class
End Namespace
