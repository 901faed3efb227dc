Imports System.ComponentModel
Imports System.Threading
Imports System.Xml
Imports Braretix.Gpl.Network.Data.NLight

Namespace Model.Configuration.IP.NLight.Import

    ''' <summary>
    ''' Imports nLight profiles from the device: each one's configuration is read from the device's
    ''' REST service into the project's profile resource of the same identifier, created when the
    ''' project has none.
    ''' </summary>
    Public Class NLightProfileImportRequest
        Inherits NLightImportRequest(Of NLightProfileInfo)

        Public Sub New(project As Project, objectsToImport As IEnumerable(Of NLightProfileInfo), synchronizationObject As ISynchronizeInvoke)
            MyBase.New(project, objectsToImport, synchronizationObject)
        End Sub

        Protected Overrides Sub ImportObjects(objectsToImport As List(Of NLightProfileInfo), cancellationToken As CancellationToken)
            For Each info As NLightProfileInfo In objectsToImport
                cancellationToken.ThrowIfCancellationRequested()
                Result.RemainingObjectsToImport.Remove(info)

                Dim doc As New XmlDocument()
                doc.LoadXml(RequestConfigurationXml(String.Format("protocols/nlight/profiles/{0}?&encode=xml&$expand=*($levels=1)", info.Identifier)))
                Dim node As XmlNode = doc.SelectSingleNode("//NLightProfile")
                If node Is Nothing Then
                    ' The device does not know this profile.
                    Result.NotImportedObjects.Add(info)
                    Continue For
                End If

                Dim resource = Project.ResourceManager.GetResources(Of NLightProfileResource)(True).FirstOrDefault(Function(r) String.Equals(r.UniqueIdentifier.Value, info.Identifier, StringComparison.OrdinalIgnoreCase))
                Dim created As Boolean = resource Is Nothing
                If created Then
                    resource = DirectCast(Project.ResourceManager.CreateNextResource(GetType(NLightProfileResource)), NLightProfileResource)
                End If
                Dim reader As New NLightProfileResourceXmlReader() With {.ObjectToRead = resource}
                reader.ReadFromXmlNode(node)
                Result.ImportedObjects.Add(info)
            Next
        End Sub

    End Class

End Namespace
