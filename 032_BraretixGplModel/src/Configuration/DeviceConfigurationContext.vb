Option Strict On
Option Explicit On


Namespace Configuration
    ''' <summary>
    ''' Describes the context in which a device is to be configured.
    ''' </summary>
    Public MustInherit Class DeviceConfigurationContext

        ''' <summary>
        ''' Only derived classes can be constructed.
        ''' </summary>
        Protected Sub New()
        End Sub

    End Class
End Namespace
