Imports System.ComponentModel
Imports System.Threading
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

                Dim xml = RequestConfigurationXml(String.Format(NLightResourceHelper.ProfileConfigurationUri, info.Identifier))
                Dim resource = Project.ResourceManager.GetResources(Of NLightProfileResource)(True).FirstOrDefault(Function(r) String.Equals(r.UniqueIdentifier.Value, info.Identifier, StringComparison.OrdinalIgnoreCase))
                Dim created As Boolean = resource Is Nothing
                If created Then
                    resource = DirectCast(Project.ResourceManager.CreateNextResource(GetType(NLightProfileResource), Nothing, String.Empty, True), NLightProfileResource)
                    Project.ResourceManager.AddResourceInfo(resource)
                End If

                If NLightResourceHelper.ReadNLightProfileResourceFromXml(resource, xml) Then
                    Result.ImportedObjects.Add(info)
                Else
                    ' The device does not know this profile.
                    If created Then resource.Delete()
                    Result.NotImportedObjects.Add(info)
                End If
            Next
        End Sub

    End Class

End Namespace
