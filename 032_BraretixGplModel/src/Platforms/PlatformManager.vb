' Keeps a shared, ordered list of platform types and matches devices against it through
' reflection. The shared constructor fills the list once, and every lookup walks it in
' registration order. Each check reads the type's SupportsDeviceAttribute, finds the method it
' names and invokes it with the device. GetDevicePlatform then creates the first matching type,
' passing the device and the synchronizing object to its constructor.
Namespace Platforms

Public NotInheritable Class PlatformManager

    Private Shared m_PlatformTypes As List(Of Type)

    Public Shared ReadOnly Property PlatformTypes As List(Of Type)
        Get
            Return m_PlatformTypes
        End Get
    End Property

    Private Sub New()

    End Sub

    Shared Sub New()
        ' RegisterPlatform adds to this list, so the list must exist before the registrations
        ' below run.
        m_PlatformTypes = New List(Of Type)

        '' This is a mark to show that automatic gen needs to register platforms here.
        '' Platforms: 

        RegisterPlatform(GetType(Braretix.Gpl.Model.Platforms.NeuronChip.NeuronChipPlatform))
        RegisterPlatform(GetType(Braretix.Gpl.Model.Platforms.Bacnet.BacnetPlatform))
        RegisterPlatform(GetType(Braretix.Gpl.Model.Platforms.ShortStack.ShortStackPlatform))
    End Sub

    Public Shared Function GetDevicePlatform(device As Network.Data.IDevice, synchronizingObject As System.ComponentModel.ISynchronizeInvoke) As Platform
        Dim devicePlatform As Platform

        For Each platformType In m_PlatformTypes
            If (IsPlatformSupportsDevice(platformType, device) = True) Then
                ' Only the first matching type in registration order is created; if none matches,
                ' the Nothing default is returned.
                devicePlatform = CType(Activator.CreateInstance(platformType, device, synchronizingObject), Platform)
                Exit For
            End If
        Next

        Return devicePlatform
    End Function

    Public Shared Function IsDeviceSupportedByAnyPlatform(device As Network.Data.IDevice) As Boolean

        For Each platformType In m_PlatformTypes
            If (IsPlatformSupportsDevice(platformType, device) = True) Then
                Return True
            End If
        Next

        Return False
    End Function

    Public Shared Function IsPlatformSupportsDevice(platformType As Type, device As Network.Data.IDevice) As Boolean

        ' A type without the attribute is treated as not supporting any device.
        If (platformType.IsDefined(GetType(SupportsDeviceAttribute), False)) Then
            Dim attributes = platformType.GetCustomAttributes(GetType(SupportsDeviceAttribute), False)

            If (attributes.Length = 0) Then
                Return False
            End If

            Dim supportsDeviceMethodName = CType(attributes(0), SupportsDeviceAttribute).SupportsDeviceMethodName
            ' The named method must be non-public and static; a public or instance method is not
            ' found here, so the result is False.
            Dim supportsDeviceMethodInfo = platformType.GetMethod(supportsDeviceMethodName, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)

            If (supportsDeviceMethodInfo Is Nothing) Then
                Return False
            End If

            Dim isSupported = False

            ' Any exception from the invoked method or from the Boolean conversion leaves the
            ' result False.
            Try
                isSupported = CType(supportsDeviceMethodInfo.Invoke(Nothing, New Object() {device}), Boolean)
            Catch ex As Exception
                '' In case this throws an exception, force not supported.
            End Try

            Return isSupported
        End If

        Return False
    End Function

    Public Shared Function GetPlatformTypesSupportingDevice(device As Network.Data.IDevice) As List(Of Type)
        Dim compatiblePlatformTypes = New List(Of Type)

        For Each platformType In m_PlatformTypes
            If (IsPlatformSupportsDevice(platformType, device) = True) Then
                compatiblePlatformTypes.Add(platformType)
            End If
        Next

        Return compatiblePlatformTypes
    End Function


    Public Shared Sub RegisterPlatform(platformType As Type)
        ' A repeated registration is ignored, so each type appears once and keeps its first
        ' position.
        If (m_PlatformTypes.Contains(platformType) = False) Then
            m_PlatformTypes.Add(platformType)
        End If
    End Sub

End Class

End Namespace
