' Collects device templates from every platform type that supports a given device. For each type
' returned by PlatformManager, it reads the type's DeviceTemplateManagerProviderAttribute and
' finds the static method the attribute names. It invokes that method by reflection to get a
' DeviceTemplateManager and appends that manager's templates. Types without the attribute or the
' method are skipped, and the returned list may be empty but is never Nothing.
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports System.Reflection

Namespace Startup
Public Class GplDeviceModelHelper

    ''' <summary>
    ''' The private constructor prevents instances; only the shared function is used.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared Function GetSupportedDeviceModels(device As Network.Data.IDevice) As List(Of DeviceTemplate)
        Dim result As New List(Of DeviceTemplate)
        Dim supportedPlatformTypes As List(Of Type) = PlatformManager.GetPlatformTypesSupportingDevice(device)

        For Each pType As Type In supportedPlatformTypes
            ' Passing True also counts an attribute inherited from a base type.
            If Not pType.IsDefined(GetType(DeviceTemplateManagerProviderAttribute), True) Then
                Continue For
            End If

            'Call the static Manager property to get the templates
            Dim managerAttr As DeviceTemplateManagerProviderAttribute = CType(pType.GetCustomAttributes(GetType(DeviceTemplateManagerProviderAttribute), True)(0), DeviceTemplateManagerProviderAttribute)
            ' Both public and non-public static methods are accepted. The method is invoked below
            ' with no target and no arguments.
            Dim managerMethod As MethodInfo = pType.GetMethod(managerAttr.GetManagerMethodName, BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic)
            If managerMethod Is Nothing Then
                Continue For
            End If

            Try
                ' Any exception in this block, such as a failed cast or a null manager, drops only
                ' this platform's templates.
                Dim manager As DeviceTemplateManager = CType(managerMethod.Invoke(Nothing, Nothing), DeviceTemplateManager)
                result.AddRange(manager.DeviceTemplates)
            Catch ex As Exception

            End Try
        Next

        Return result
    End Function

End Class
End Namespace
