' Names a platform class's device-check method, which PlatformManager finds as a non-public static
' method and invokes with the device.
Namespace Platforms

<AttributeUsage(AttributeTargets.Class)>
Public Class SupportsDeviceAttribute
    Inherits Attribute

    Private m_SupportsDeviceMethodName As String

    Public ReadOnly Property SupportsDeviceMethodName As String
        Get
            Return m_SupportsDeviceMethodName
        End Get
    End Property


    Public Sub New(supportsDeviceMethodName As String)

        m_SupportsDeviceMethodName = supportsDeviceMethodName

    End Sub


End Class

End Namespace
