Imports System.ComponentModel
Imports System.Threading
Imports System.Xml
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
                cancellationToken.ThrowIfCancellationRequested()
                Result.RemainingObjectsToImport.Remove(info)

                Dim doc As New XmlDocument()
                doc.LoadXml(RequestConfigurationXml(String.Format("protocols/nlight/devices/{0}?&encode=xml&$expand=*($levels=1)", info.Identifier)))
                Dim node As XmlNode = doc.SelectSingleNode("//NLightDevice")
                If node Is Nothing Then
                    ' The device does not know this device.
                    Result.NotImportedObjects.Add(info)
                    Continue For
                End If

                Dim resource = Project.ResourceManager.GetResources(Of NLightDeviceResource)(True).FirstOrDefault(Function(r) String.Equals(r.UniqueIdentifier.Value, info.Identifier, StringComparison.OrdinalIgnoreCase))
                Dim created As Boolean = resource Is Nothing
                If created Then
                    resource = DirectCast(Project.ResourceManager.CreateNextResource(GetType(NLightDeviceResource)), NLightDeviceResource)
                End If
                Dim reader As New NLightDeviceResourceXmlReader() With {.ObjectToRead = resource}
                reader.ReadFromXmlNode(node, New NLightDeviceXmlReadOptions() With {.AllowModelChanges = created})
                Result.ImportedObjects.Add(info)
            Next
        End Sub

    End Class

End Namespace
