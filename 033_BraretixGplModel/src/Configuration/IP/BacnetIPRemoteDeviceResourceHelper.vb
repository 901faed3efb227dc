' Static helpers for BACnet IP remote devices and the network-value resources they own. Each
' device owns a block of 1000 resource indexes above 100000, chosen from the device's own index,
' and the index helpers convert between absolute and relative positions in that block. Duplication
' and the template round trip both use this scheme, so a copied or reloaded object lands at the
' same offset inside its new device's block. GetInfoFromResource serialises each owned object, and
' its trend log if it has one, to XML keyed by relative index. UpdateResourceFromTemplate deletes
' the device's current network values and rebuilds them from that XML.
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Network.Data.Bacnet
Imports System.Linq
Imports Braretix.Shared.Properties
Imports System.Xml
Imports Braretix.Shared.Xml
Imports System.IO

Namespace Configuration.IP
Public Class BacnetIPRemoteDeviceResourceHelper

    Public Shared Function ComputeRemoteObjectResourceStartIndex(remoteDeviceResourceIndex As Integer) As Integer
        ' Block start grows by 1000 per device index, e.g. device index 0 gives 101000 and device
        ' index 2 gives 103000, so objects of different devices never share indexes while each
        ' device has fewer than 1000 objects.
        Return 100000 + (remoteDeviceResourceIndex + 1) * 1000
    End Function

    Public Shared Function ComputeRemoteObjectRelativeIndex(remoteObjectIndex As Integer) As Integer
        ' Offset of an object inside its device block, e.g. 103045 gives 45; it is only meaningful
        ' while offsets stay below 1000.
        Return remoteObjectIndex Mod 1000
    End Function

    Public Shared Function DecomposeRemoteDeviceIndexFromRemoteObjectIndex(remoteObjectIndex As Integer) As Integer
        ' Indexes below 101000 fall before device 0's block, so no device index can be derived
        ' from them.
        If remoteObjectIndex < 101000 Then
            Throw New ArgumentOutOfRangeException("remoteObjectIndex", String.Format("{0} is not in remote object expected index range", remoteObjectIndex))
        End If

        ' Inverse of ComputeRemoteObjectResourceStartIndex using integer division, e.g. 103045
        ' gives (3045 \ 1000) - 1 = 2.
        Return ((remoteObjectIndex - 100000) \ 1000) - 1
    End Function

    Public Shared Function GetRemoteDevice(resourceManager As ResourceManager, deviceInstance As Integer) As BacnetIPRemoteDeviceResource
        ' Returns the first remote device whose DeviceInstance matches, or Nothing; if several
        ' devices share an instance, only the first is found.
        Return resourceManager.GetResources(Of BacnetIPRemoteDeviceResource)(True).Where(Function(anyRemoteDevice As BacnetIPRemoteDeviceResource) anyRemoteDevice.DeviceInstance.Value = deviceInstance).FirstOrDefault()
    End Function

    Public Shared Function GetRemoteDevice(resourceManager As ResourceManager, deviceName As String) As BacnetIPRemoteDeviceResource
        Return resourceManager.GetResources(Of BacnetIPRemoteDeviceResource)(True).Where(Function(anyRemoteDevice As BacnetIPRemoteDeviceResource) anyRemoteDevice.ObjectName.Value = deviceName).FirstOrDefault()
    End Function

    ''' <summary>
    ''' Only resources with the RemoteObject operation are considered, and device instance, object
    ''' instance and object type must all match; returns Nothing when none do.
    ''' </summary>
    Public Shared Function GetRemoteObject(resourceManager As ResourceManager, deviceInstance As Integer, objectInstance As Integer, objectType As ObjectType) As BacnetIPNetworkValueResource
        Return resourceManager.GetResources(Of BacnetIPNetworkValueResource)(True).Where(Function(res As BacnetIPNetworkValueResource) res.Operation.Value = BacnetIPNetworkValueOperation.RemoteObject AndAlso
                               res.Target.Value.DeviceInstance.Value = deviceInstance AndAlso
                               res.Target.Value.ObjectInstance.Value = objectInstance AndAlso
                               res.Target.Value.ObjectType.Value = objectType).FirstOrDefault()
    End Function

    Public Shared Sub DuplicateRemoteDevice(remoteDeviceResource As BacnetIPRemoteDeviceResource, duplicateParameters As BacnetIPRemoteDeviceDuplicateParameters)
        ' No copies are made when NumberOfCopies is zero or less. For copy n the index is
        ' StartNumber + n - 2 and the instance is the source instance + n times the step, e.g.
        ' StartNumber 5, instance 1000, step 10 gives index 4 / 1010, then index 5 / 1020.
        For step_map As Integer = 1 To duplicateParameters.NumberOfCopies.Value
            DuplicateRemoteDevice(remoteDeviceResource, duplicateParameters.StartNumber.Value + step_map - 2, remoteDeviceResource.DeviceInstance.Value + (step_map * duplicateParameters.DeviceInstanceIncrementStep.Value))
        Next step_map

    End Sub

    Private Shared Sub DuplicateRemoteDevice(remoteDeviceResource As BacnetIPRemoteDeviceResource, newRemoteDeviceResourceIndex As Integer, newRemoteDeviceInstance As Integer)
        Dim rdResourceManager As ResourceManager = remoteDeviceResource.ResourceManager
        Dim remoteDeviceObjectBaseIndex As Integer = BacnetIPRemoteDeviceResourceHelper.ComputeRemoteObjectResourceStartIndex(remoteDeviceResource.Index)
        Dim projectResourceManager As ResourceManager = remoteDeviceResource.Project.ResourceManager
        ' The new device is created in the project's resource manager at the requested index,
        ' while its objects below are created in the source device's manager.
        Dim newRdResource As BacnetIPRemoteDeviceResource = DirectCast(projectResourceManager.CreateNextResource(GetType(BacnetIPRemoteDeviceResource), Nothing, String.Empty, True, 0, newRemoteDeviceResourceIndex), BacnetIPRemoteDeviceResource)
        newRdResource.Name = remoteDeviceResource.Name
        newRdResource.CopyFrom(remoteDeviceResource)

        Dim remoteDeviceSourcerelations As IEnumerator(Of ResourceRelationship) = Nothing

        Try
            ' Only owned network values with the RemoteObject operation are copied; other
            ' relations of the source device are left out.
            remoteDeviceSourcerelations = remoteDeviceResource.GetRelationsAsSource().Where(Function(rel) TypeOf rel.ToResource Is BacnetIPNetworkValueResource AndAlso DirectCast(rel.ToResource, BacnetIPNetworkValueResource).Operation.Value = BacnetIPNetworkValueOperation.RemoteObject).GetEnumerator()

            While remoteDeviceSourcerelations.MoveNext()
                Dim remoteObjectRes As BacnetIPNetworkValueResource = DirectCast(remoteDeviceSourcerelations.Current.ToResource, BacnetIPNetworkValueResource)
                ' The offset inside the source block is reused in the new block, e.g. source
                ' device index 0 with object 101007 gives offset 7, and a new device at index 4
                ' gets object 105007.
                Dim remoteObjectResRelativeIndex As Integer = remoteObjectRes.Index - remoteDeviceObjectBaseIndex
                Dim newRemoteObjectResIndex As Integer = BacnetIPRemoteDeviceResourceHelper.ComputeRemoteObjectResourceStartIndex(newRdResource.Index) + remoteObjectResRelativeIndex

                Dim newRemoteObjectRes As BacnetIPNetworkValueResource = DirectCast(rdResourceManager.CreateNextResource(GetType(BacnetIPNetworkValueResource), Nothing, String.Empty, True, 0, newRemoteObjectResIndex), BacnetIPNetworkValueResource)
                ' The ownership relation is added before CopyFrom and Save, so the copy is
                ' attached to the new device from the start.
                rdResourceManager.AddRelation(newRdResource, newRemoteObjectRes, ResourceRelationshipType.SingleOwnership)

                newRemoteObjectRes.CopyFrom(remoteObjectRes)
                newRemoteObjectRes.Save()
            End While
        Finally
            ' Disposing in Finally releases the enumerator even when creating or saving a copy
            ' throws.
            If remoteDeviceSourcerelations IsNot Nothing Then
                remoteDeviceSourcerelations.Dispose()
            End If
        End Try

        ' Update device instance after all objects are created
        newRdResource.DeviceInstance.Value = newRemoteDeviceInstance
        newRdResource.Save()
    End Sub

    ''' <summary>
    ''' Update the resource from the info gather in the template file.
    ''' </summary>
    Public Shared Sub UpdateResourceFromTemplate(deviceResource As BacnetIPRemoteDeviceResource, template As TemplateFile)
        ' Load from file.
        Dim templateInfo = template.Load()
        UpdateResourceFromTemplate(deviceResource, templateInfo)
    End Sub

    ''' <summary>
    ''' Update the resource from the template info.
    ''' </summary>
    Public Shared Sub UpdateResourceFromTemplate(deviceResource As BacnetIPRemoteDeviceResource, templateInfo As RemoteDeviceTemplateInfo)
        ' Delete the object embedded in the device resource
        Dim remoteObjectRelations As List(Of ResourceRelationship) = deviceResource.GetRelationsAsSource(GetType(BacnetIPNetworkValueResource))

        ' Take it a step at the time since the data is modified upon resource deletion
        For Each relation As ResourceRelationship In remoteObjectRelations
            ' Deletion runs before the Nothing check, so passing no template info just clears the
            ' device's network values.
            relation.ToResource.Delete()
        Next relation

        ' Template info can be nothing, if this is a removal operation
        If templateInfo Is Nothing Then
            Return
        End If

        ' BeginUpdate is paired with EndUpdate in the Finally block, so the update is closed even
        ' when an object fails to load.
        deviceResource.BeginUpdate()

        Try

            Dim remoteObjectResourceStartIndex As Integer = ComputeRemoteObjectResourceStartIndex(deviceResource.Index)

            ' Initialize the remote object resources from the template info
            For Each objectInfo In templateInfo.RemoteObjects
                ' The template's relative index is placed in this device's block, e.g. device
                ' index 1 (start 102000) and template index 12 give resource 102012.
                Dim remoteObjectResource As BacnetIPNetworkValueResource = DirectCast(deviceResource.ResourceManager.CreateNextResource(GetType(BacnetIPNetworkValueResource), Nothing, String.Empty, True, 0, remoteObjectResourceStartIndex + objectInfo.Index), BacnetIPNetworkValueResource)

                Try
                    ' Initialize the resource object from xml data
                    ObjectXmlHelper.ReadFromXml(remoteObjectResource, objectInfo.ObjectData)

                    ' Make sure the information is coherent with the template
                    If remoteObjectResource.Target.Value.PropertyIdentifier.Value <> PropertyIdentifier.PresentValue Then
                        ' Only PresentValue targets are accepted. The Catch below deletes just the
                        ' object being loaded and rethrows, so objects already saved earlier in
                        ' the loop stay.
                        Throw New Exception("Property Identifier must be PresentValue!")
                    End If

                    ' Add the relation with the device
                    deviceResource.ResourceManager.AddRelation(deviceResource, remoteObjectResource, ResourceRelationshipType.SingleOwnership)

                    If remoteObjectResource.GenerateTrendLogProperty.Value = True Then
                        ' The trend log XML is read only when the object asks for a trend log and
                        ' the template actually carries one; otherwise the flag is cleared.
                        If Not String.IsNullOrEmpty(objectInfo.TrendLogData) Then
                            ' Initialize the trendlog embedded in the remote resource
                            Dim embeddedTrendlog As BacnetIPTrendLogResource = remoteObjectResource.GetTrendLogResource()

                            ' ReadFromXml may replace the name from the template, so the embedded
                            ' trend log's current name is kept and restored afterwards.
                            Dim originalName As String = embeddedTrendlog.Name

                            ObjectXmlHelper.ReadFromXml(embeddedTrendlog, objectInfo.TrendLogData)

                            ' Restore name to avoid "conflict"
                            embeddedTrendlog.Name = originalName

                        Else
                            ' All config was made in the "Local" trend log, so remove embedded trendlog
                            remoteObjectResource.GenerateTrendLogProperty.Value = False
                        End If
                    End If

                    remoteObjectResource.Save()
                Catch ex As Exception
                    ' Delete the resource and any relationship with it
                    remoteObjectResource.Delete()

                    Throw
                End Try
            Next objectInfo
        Finally
            deviceResource.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Saves the value of the resource in the given template.
    ''' </summary>
    Public Shared Sub SaveResourceAsTemplate(deviceResource As BacnetIPRemoteDeviceResource, template As RemoteDeviceTemplateFile)
        Dim info As RemoteDeviceTemplateInfo = BacnetIPRemoteDeviceResourceHelper.GetInfoFromResource(deviceResource)

        template.Save(info)
    End Sub

    ''' <summary>
    ''' Generate the template info from the resource.
    ''' </summary>
    Public Shared Function GetInfoFromResource(deviceResource As BacnetIPRemoteDeviceResource) As RemoteDeviceTemplateInfo
        ' The template info is named after the device's ObjectName.
        Dim info As New RemoteDeviceTemplateInfo(deviceResource.ObjectName.Value)

        ' Same block start as used when loading, so relative indexes round-trip to the same
        ' positions.
        Dim remoteObjectResourceStartIndex As Integer = BacnetIPRemoteDeviceResourceHelper.ComputeRemoteObjectResourceStartIndex(deviceResource.Index)

        For Each remoteObjectResource As BacnetIPNetworkValueResource In deviceResource.GetRemoteObjects()
            ' Generate the xml
            Dim writer As New XmlDocument()
            ObjectXmlHelper.WriteToXmlNode(remoteObjectResource, writer)
            Dim trendLogResource As BacnetIPTrendLogResource = remoteObjectResource.GetTrendLogResource()
            Dim trendLogWriter As XmlDocument = Nothing

            ' A second XML document is built only when the object has a trend log; otherwise the
            ' object info is stored without trend log data.
            If trendLogResource IsNot Nothing Then
                trendLogWriter = New XmlDocument()
                ObjectXmlHelper.WriteToXmlNode(trendLogResource, trendLogWriter)
            End If

            ' Store the info in the template info
            If trendLogWriter Is Nothing Then
                ' Relative index is the absolute index minus the block start, e.g. object 102012
                ' on device index 1 is stored as 12.
                info.RemoteObjects.Add(New RemoteDeviceTemplateObjectInfo(remoteObjectResource.Index - remoteObjectResourceStartIndex, writer.InnerXml))
            Else
                info.RemoteObjects.Add(New RemoteDeviceTemplateObjectInfo(remoteObjectResource.Index - remoteObjectResourceStartIndex, writer.InnerXml, trendLogWriter.InnerXml))
            End If
        Next remoteObjectResource

        Return info
    End Function

End Class
End Namespace
