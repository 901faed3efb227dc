' Queries attached device extensions through private transfer messages and decodes each fixed-size
' reply into a DeviceExtensionInfo. GetDeviceExtensionData asks for each instance of a type by
' local index; when a reply has the wrong size, it sets LegacyService and asks again by global
' index. InternalGetDeviceExtensionsInfo then splits the collected bytes into records and fills
' the fields. It also takes a name from the matching template and numbers the instances.
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Network.Data.Lon
Imports Braretix.Shared.Tools

Namespace Platforms.ShortStack
    Public Class ShortStackDeviceExtensionInfoManager
        Inherits Common.DeviceExtensionInfoManager

        ''' <summary>
        ''' Types are queried in this fixed order, and a type's global base index is the sum of the
        ''' counts of the types before it. Reordering changes the global indexes used by the legacy
        ''' request.
        ''' </summary>
        Private Shared ReadOnly _ExtensionTypeOrder As Common.DeviceExtensionType() = {Common.DeviceExtensionType.RemoteIO, Common.DeviceExtensionType.ComSensor, Common.DeviceExtensionType.MultiSensor, Common.DeviceExtensionType.LightAndSunblind, Common.DeviceExtensionType.DisplayX50, Common.DeviceExtensionType.GenericExtension}

        Public Sub New(platform As ShortStackPlatform)
            MyBase.New(platform)
        End Sub

        ''' <summary>
        ''' deviceExtensionBaseIndex is passed ByRef and grows by each type's count.
        ''' </summary>
        Public Overrides Function GetAllDeviceExtensionInfo() As System.Collections.Generic.List(Of Common.DeviceExtensionInfo)
            Dim result As New List(Of Common.DeviceExtensionInfo)

            ' Starts at 0 and is advanced inside GetDeviceExtensionData by each type's count. With
            ' RemoteIO 2, ComSensor 0 and MultiSensor 3, the MultiSensor records use global
            ' indexes 2, 3 and 4.
            Dim deviceExtensionBaseIndex As Integer
            For Each extensionType As Common.DeviceExtensionType In _ExtensionTypeOrder
                Dim instance As List(Of Common.DeviceExtensionInfo) = InternalGetDeviceExtensionsInfo(extensionType, deviceExtensionBaseIndex)
                If instance IsNot Nothing Then result.AddRange(instance)
            Next

            Return result
        End Function

        Public Overrides Function GetDeviceExtensionInfo(extensionType As Common.DeviceExtensionType) As List(Of Common.DeviceExtensionInfo)
            ' The base index is the sum of the counts of the types queried before this one in
            ' GetAllDeviceExtensionInfo, so a legacy request uses the same global index.
            Dim deviceExtensionBaseIndex As Integer
            ' For the first type, or a type absent from the order (IndexOf gives -1), the loop
            ' runs zero times and the base stays 0.
            For i As Integer = 0 To Array.IndexOf(_ExtensionTypeOrder, extensionType) - 1
                deviceExtensionBaseIndex += GetNumberOfSupportedDeviceExtension(_ExtensionTypeOrder(i))
            Next
            ' The base is a local here, so the callee's increment is discarded.
            Return InternalGetDeviceExtensionsInfo(extensionType, deviceExtensionBaseIndex)
        End Function

        Private Function InternalGetDeviceExtensionsInfo(deviceExtensionType As Common.DeviceExtensionType, ByRef deviceExtensionBaseIndex As Integer) As List(Of Common.DeviceExtensionInfo)
            Dim bufferList As List(Of Byte) = GetDeviceExtensionData(deviceExtensionType, deviceExtensionBaseIndex)
            If bufferList Is Nothing Then Return Nothing

            ' Only replies of exactly ExtensionsInfoByteSize bytes reach bufferList. The stream
            ' therefore holds whole records, and each Read fills buffer with one record.
            Dim buffer() As Byte = New Byte((ExtensionsInfoByteSize) - 1) {}
            Dim lastFoundExtensionIdentifier As String = String.Empty
            Dim result As New List(Of Common.DeviceExtensionInfo)
            Dim deviceInstanceIndex As Integer
            Using target As New IO.MemoryStream(bufferList.ToArray())
                While target.Read(buffer, 0, buffer.Length) > 0
                    Dim instance As New Common.DeviceExtensionInfo()

                    instance.IsDeviceAvailable = Convert.ToBoolean(buffer(0))

                    ' Byte 0 flags availability, where any nonzero value is True. Bytes 1 to 12
                    ' hold the hardware identifier, reversed so the last byte received leads the
                    ' text.
                    Dim scratch As Byte() = ArrayTools.GetRange(buffer, 1, 12)
                    Array.Reverse(scratch)
                    instance.HardwareIdentifier = ArrayTools.ConvertByteArrayToString(scratch, String.Empty, 16)

                    ' Bytes 13 to 20 hold the model type, also reversed. This text selects the
                    ' device template below.
                    scratch = ArrayTools.GetRange(buffer, 13, 8)
                    Array.Reverse(scratch)
                    instance.ModelType = ArrayTools.ConvertByteArrayToString(scratch, String.Empty, 16)

                    ' Major and minor come from bytes 21 and 22, build and revision from pairs
                    ' 23–24 and 25–26, and device type from byte 27. Each is zero-padded to four
                    ' bytes.
                    instance.MajorNumber = BinaryConverter.ToInt32(New Byte() {buffer(21), 0, 0, 0})
                    instance.MinorNumber = BinaryConverter.ToInt32(New Byte() {buffer(22), 0, 0, 0})
                    instance.BuildNumber = BinaryConverter.ToInt32(New Byte() {buffer(23), buffer(24), 0, 0})
                    instance.RevisionNumber = BinaryConverter.ToInt32(New Byte() {buffer(25), buffer(26), 0, 0})
                    instance.DeviceType = BinaryConverter.ToInt32(New Byte() {buffer(27), 0, 0, 0})

                    ' Name stays unset when no template matches the model type or the template
                    ' lacks a DeviceInformationComponent.
                    Dim template As DeviceTemplate = ShortStackDeviceTemplateManager.Instance.GetTemplateForModelType(instance.ModelType)
                    If template IsNot Nothing Then
                        Dim deviceInfoComponent As DeviceInformationComponent = template.GetComponent(GetType(DeviceInformationComponent))
                        If deviceInfoComponent IsNot Nothing Then
                            instance.Name = deviceInfoComponent.GetExtensionNameByType(instance.DeviceType)
                        End If
                    End If

                    ' the index is common for devices of the same type (extensionIdentifier).
                    ' e.g. Multi-sensor 2
                    If LegacyService AndAlso instance.ModelType <> EmptyModelType AndAlso instance.ModelType <> lastFoundExtensionIdentifier Then
                        ' In legacy mode, numbering restarts at 1 when a non-empty model type
                        ' differs from the previous one: A, A, B gives 1, 2, 1. Otherwise it runs
                        ' 1 to n. LegacyService may have been set by the data fetch above.
                        lastFoundExtensionIdentifier = instance.ModelType
                        deviceInstanceIndex = 0
                    End If
                    deviceInstanceIndex += 1
                    instance.Index = deviceInstanceIndex

                    result.Add(instance)
                End While
                target.Close()
            End Using

            Return result
        End Function

        Private Function GetDeviceExtensionData(deviceExtensionType As Common.DeviceExtensionType, ByRef deviceExtensionBaseIndex As Integer) As List(Of Byte)
            Dim deviceExtensionNumber As Integer = GetNumberOfSupportedDeviceExtension(deviceExtensionType)
            ' A count of zero returns Nothing before any message is sent and leaves the base
            ' unchanged.
            If deviceExtensionNumber = 0 Then Return Nothing

            ' The base is advanced first, so the global index below subtracts the count back. Base
            ' 2 with count 3 becomes 5, and local 0 to 2 map to 2, 3 and 4.
            deviceExtensionBaseIndex += deviceExtensionNumber
            Dim result As New List(Of Byte)

            Dim spStack As ShortStackPlatform = Platform
            For localDeviceExtensionIndex As Integer = 0 To deviceExtensionNumber - 1
                Dim scratch As Byte() = spStack.SendPrivateTransferMessage(ExplicitMessageType.Read, PrivateTransferService.GetExternalDeviceDataByType, {deviceExtensionType, localDeviceExtensionIndex})
                If scratch.Length = ExtensionsInfoByteSize Then
                    result.AddRange(scratch)
                Else
                    ' A reply of any other size switches to the legacy request, addressed by the
                    ' index across all types.
                    LegacyService = True
                    Dim globalDeviceExtensionIndex As Integer = deviceExtensionBaseIndex - deviceExtensionNumber + localDeviceExtensionIndex
                    scratch = spStack.SendPrivateTransferMessage(ExplicitMessageType.Read, PrivateTransferService.GetExternalDeviceData, {globalDeviceExtensionIndex})
                    ' If the legacy reply is also the wrong size, that extension is dropped, so
                    ' fewer records than the count can return.
                    If scratch.Length = ExtensionsInfoByteSize Then
                        result.AddRange(scratch)
                    End If
                End If
            Next

            Return result
        End Function

    End Class
End Namespace
