' Runs the device pass of an nLight import. For each requested device it checks for cancellation
' and takes the device off Result.RemainingObjectsToImport. It requests the device's XML through
' the base class, finds or creates the project's NLightDeviceResource with the same identifier,
' and reads the XML into it with NLightResourceHelper. A read that finds no NLightDevice node
' returns False before touching the resource. In that case a resource made just for this device is
' deleted, and the device is listed in NotImportedObjects.
Imports System.ComponentModel
Imports System.Threading
Imports Braretix.Gpl.Network.Data.NLight

Namespace Model.Configuration.IP.NLight.Import

    ''' <summary>
    ''' Imports nLight devices from the device: each one's configuration is read from the device's
    ''' REST service into the project's device resource of the same identifier, created when the
    ''' project has none.
    ''' </summary>
    Public Class NLightDeviceImportRequest
        Inherits NLightImportRequest(Of NLightDeviceInfo)

        Public Sub New(project As Project, objectsToImport As IEnumerable(Of NLightDeviceInfo), synchronizationObject As ISynchronizeInvoke)
            MyBase.New(project, objectsToImport, synchronizationObject)
        End Sub

        Protected Overrides Sub ImportObjects(objectsToImport As List(Of NLightDeviceInfo), cancellationToken As CancellationToken)
            For Each info As NLightDeviceInfo In objectsToImport
                ' Checked before each device, so cancelling leaves the devices not yet processed
                ' in RemainingObjectsToImport.
                cancellationToken.ThrowIfCancellationRequested()
                Result.RemainingObjectsToImport.Remove(info)

                ' Identifier "0A1B" becomes
                ' "protocols/nlight/devices/0A1B?&encode=xml&$expand=*($levels=1)".
                Dim xml = RequestConfigurationXml(String.Format(NLightResourceHelper.DeviceConfigurationUri, info.Identifier))
                ' Matched against UniqueIdentifier (read from the XML element HexID) without
                ' regard to case.
                Dim resource = Project.ResourceManager.GetResources(Of NLightDeviceResource)(True).FirstOrDefault(Function(r) String.Equals(r.UniqueIdentifier.Value, info.Identifier, StringComparison.OrdinalIgnoreCase))
                Dim created As Boolean = resource Is Nothing
                If created Then
                    resource = DirectCast(Project.ResourceManager.CreateNextResource(GetType(NLightDeviceResource), Nothing, String.Empty, True), NLightDeviceResource)
                    Project.ResourceManager.AddResourceInfo(resource)
                End If

                ' Only a newly created resource may take its model from the device; a device
                ' already in the project is read with AllowModelChanges off.
                If NLightResourceHelper.ReadNLightDeviceResourceFromXml(resource, xml, New NLightDeviceXmlReadOptions() With {.AllowModelChanges = created}) Then
                    Result.ImportedObjects.Add(info)
                Else
                    ' The device does not know this device.
                    If created Then resource.Delete()
                    Result.NotImportedObjects.Add(info)
                End If
            Next
        End Sub

    End Class

End Namespace
