' Finds BACnet objects owned by the referenceable that are targeted by external point resources
' bound to this same device. Owned children are gathered first, and the project-wide scan of
' external points happens only when there is at least one. Each point passes through
' IsBindingToLocalDevice before its object identifier is compared with the identifier of every
' owned object. Each match adds one reference that carries the referenceable, the owned object and
' the external point.
Namespace Platforms.Bacnet
    Public Class BacnetNetworkValueReferenceAnalysisHandler
        Inherits ObjectReferenceAnalysisHandler

        Public Overrides Function AnalyzeReferences(ByVal analyzer As ReferenceAnalyzer, ByVal referenceable As IReferenceable, ByVal result As ReferenceAnalysisResult) As Boolean
            Dim found As Boolean = False

            Dim ownedResources As List(Of Configuration.Bacnet.BacnetObjectResource) = Me.GetOwnershipRelationChildrenResources(Of Configuration.Bacnet.BacnetObjectResource)(referenceable)

            ' With no owned BACnet objects nothing can match, so the project-wide resource query
            ' is skipped and False is returned.
            If ownedResources.Count > 0 Then
                Dim networkValues As List(Of Configuration.Bacnet.BacnetExternalPointResource) = analyzer.Project.ResourceManager.GetResources(Of Configuration.Bacnet.BacnetExternalPointResource)(True)

                For Each networkValue As Configuration.Bacnet.BacnetExternalPointResource In networkValues
                    If found AndAlso result.Query.Options.Scope <> ReferenceAnalysisScope.AllRefs Then
                        Exit For
                    End If

                    If Me.IsBindingToLocalDevice(networkValue) Then
                        ' The stored numeric object ID is wrapped in an ObjectIdentifier so that
                        ' it can be compared directly with what each owned object reports.
                        Dim objectIdentifier As Network.Data.Bacnet.ObjectIdentifier = New Network.Data.Bacnet.ObjectIdentifier(CUInt(networkValue.ObjectID.Value))

                        For Each ownedResource As Configuration.Bacnet.BacnetObjectResource In ownedResources
                            ' The inner loop honours the same early exit, so a single match ends
                            ' both loops when only one reference is needed.
                            If found AndAlso result.Query.Options.Scope <> ReferenceAnalysisScope.AllRefs Then
                                Exit For
                            End If

                            If CType(ownedResource, Configuration.Common.IBacnetObjectResource).GetObjectIdentifier() = objectIdentifier Then
                                result.References(referenceable).Add(New BacnetNetworkValueReferenceInfo(referenceable, ownedResource, networkValue))
                                found = True
                            End If
                        Next ownedResource
                    End If
                Next networkValue
            End If

            Return found
        End Function

        ''' <summary>
        ''' A BACnetPointValue binding never counts as local. A send-global or send-local broadcast
        ''' COV access type always counts as local, whatever its device ID. Any other point is local
        ''' only when its DeviceID equals the device instance of the BACnet service on the point's
        ''' own device.
        ''' </summary>
        Private Function IsBindingToLocalDevice(ByVal networkValue As Configuration.Bacnet.BacnetExternalPointResource) As Boolean
            If networkValue.BindingType.Value = Configuration.Bacnet.ExternalPointBindingType.BACnetPointValue Then
                Return False
            End If

            If networkValue.AccessType.Value = Configuration.Bacnet.ExternalPointAccessType.SendGlobalBroadcastCOV OrElse networkValue.AccessType.Value = Configuration.Bacnet.ExternalPointAccessType.SendLocalBroadcastCOV Then
                Return True
            End If

            Dim bacnet As Network.Data.Bacnet.Services.IBacnetService = CType(networkValue.DevicePlatform.Device, Network.Data.INetworkObject).GetService(Of Network.Data.Bacnet.Services.IBacnetService)()
            Return networkValue.DeviceID.Value = bacnet.DeviceInstance
        End Function
    End Class
End Namespace
