' Class-level attribute that carries a method name exactly as given and exposes it read-only.
' Nothing here looks that method up or checks that it exists.
Namespace Platforms.Common.DeviceTemplates
    <AttributeUsage(AttributeTargets.Class)>
    Public Class ChangeDeviceTemplateProviderAttribute
        Inherits Attribute
        Private _ChangeDeviceTemplateMethodName As String
        Public ReadOnly Property ChangeDeviceTemplateMethodName As String
            Get
                Return Me._ChangeDeviceTemplateMethodName
            End Get
        End Property

        Public Sub New(ByVal changeDeviceTemplateMethodName As String)
            Me._ChangeDeviceTemplateMethodName = changeDeviceTemplateMethodName
        End Sub
    End Class
End Namespace
