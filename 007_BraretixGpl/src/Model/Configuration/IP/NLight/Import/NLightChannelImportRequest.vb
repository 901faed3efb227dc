' Runs the channel pass of an nLight import. For each requested channel it checks for cancellation
' and takes the channel off Result.RemainingObjectsToImport. It then fetches the channel's XML
' through the base class's RequestConfigurationXml, finds or creates the project's matching
' NLightChannelResource, and reads the XML into it via NLightResourceHelper. When the read
' completes, the channel is listed in ImportedObjects or NotImportedObjects. A resource created
' only for a channel the device does not know is deleted again, so no empty resource is left
' behind.
Imports System.ComponentModel
Imports System.Threading
Imports Braretix.Gpl.Network.Data.NLight

Namespace Model.Configuration.IP.NLight.Import

    ''' <summary>
    ''' Imports nLight channels from the device: each one's configuration is read from the device's
    ''' REST service into the project's channel resource of the same identifier, created when the
    ''' project has none.
    ''' </summary>
    Public Class NLightChannelImportRequest
        Inherits NLightImportRequest(Of NLightChannelInfo)

        Public Sub New(project As Project, objectsToImport As IEnumerable(Of NLightChannelInfo), synchronizationObject As ISynchronizeInvoke)
            MyBase.New(project, objectsToImport, synchronizationObject)
        End Sub

        Protected Overrides Sub ImportObjects(objectsToImport As List(Of NLightChannelInfo), cancellationToken As CancellationToken)
            For Each info As NLightChannelInfo In objectsToImport
                ' Cancellation is checked before each channel, so a cancel stops between channels,
                ' and the channels not yet reached stay in RemainingObjectsToImport.
                cancellationToken.ThrowIfCancellationRequested()
                Result.RemainingObjectsToImport.Remove(info)

                ' The identifier fills the {0} placeholder: UniqueId "AB12" gives
                ' "protocols/nlight/channels/AB12?&encode=xml&$expand=*($levels=1)".
                Dim xml = RequestConfigurationXml(String.Format(NLightResourceHelper.ChannelConfigurationUri, info.UniqueId))
                ' The match ignores case, so a device identifier "ab12" finds a project channel
                ' stored as "AB12" and updates it instead of creating a duplicate.
                Dim resource = Project.ResourceManager.GetResources(Of NLightChannelResource)(True).FirstOrDefault(Function(r) String.Equals(r.UniqueId.Value, info.UniqueId, StringComparison.OrdinalIgnoreCase))
                Dim created As Boolean = resource Is Nothing
                If created Then
                    resource = DirectCast(Project.ResourceManager.CreateNextResource(GetType(NLightChannelResource), Nothing, String.Empty, True), NLightChannelResource)
                    Project.ResourceManager.AddResourceInfo(resource)
                End If

                ' Type and gateway-type changes are permitted only for a freshly created resource;
                ' an existing channel is read with both options off.
                If NLightResourceHelper.ReadNLightChannelResourceFromXml(resource, xml, New NLightChannelXmlReadOptions() With {.AllowTypeChanges = created, .AllowGatewayTypeChanges = created}) Then
                    Result.ImportedObjects.Add(info)
                Else
                    ' The device does not know this channel.
                    If created Then resource.Delete()
                    Result.NotImportedObjects.Add(info)
                End If
            Next
        End Sub

    End Class

End Namespace
