' Converts BACnet network value resources between the IP form, which keeps read and write timing
' on each value, and the IP2 form, which keeps it on a shared policy resource that the value
' points to by index. Going to IP2, a detached template policy is filled from the source value and
' compared with existing policies so that identical settings share one policy; a new project
' policy is created only when none matches, and then an inactive IP2 value is created and linked
' to it. Going back, an inactive IP value is created and copied, IP2-only operations are remapped,
' and the policy found by index refills the timing fields. Each creation copies between
' SuspendEvents/BeginUpdate and a Finally that ends the update, saves and resumes events; a failed
' copy deletes the new resource and returns Nothing. A second class empties email recipients on
' IP2 notification classes.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Shared.Attributes
Imports Braretix.Shared.Enums
Imports Braretix.Shared.Extensions
Imports Braretix.Shared.Properties

Namespace Compatibility.IP2
	Public Class IP2BacnetNetworkValueResourceConverter
		Implements IResourceConverter
		''' <summary>
		''' Dispatches on the runtime type of the source and the requested target type.
		''' IsAssignableFrom means a subtype of either target type also selects that branch. Any
		''' other pairing throws instead of returning Nothing. Nothing from the helpers below means
		''' a creation or copy failed, and it is passed back unchanged.
		''' </summary>
		Public Function ConvertResourceTo(fromResource As AdvancedConfigurableResource, toResourceType As Type, project As Project, platform As Platforms.Platform) As AdvancedConfigurableResource Implements IResourceConverter.ConvertResourceTo
			Dim convertedResource As AdvancedConfigurableResource = Nothing

			Select Case True
				Case TypeOf fromResource Is BacnetIPNetworkValueResource AndAlso GetType(IP2BacnetNetworkValueResource).IsAssignableFrom(toResourceType)
					convertedResource = Me.ConvertNetworkValueToIP2(DirectCast(fromResource, BacnetIPNetworkValueResource), project, platform)
					Exit Select
				Case TypeOf fromResource Is IP2BacnetNetworkValueResource AndAlso GetType(BacnetIPNetworkValueResource).IsAssignableFrom(toResourceType)
					convertedResource = Me.ConvertNetworkValueFromIP2(DirectCast(fromResource, IP2BacnetNetworkValueResource), project, platform)
					Exit Select
				Case Else
					Throw New Exception(String.Format("Unsupported conversion from {0} to {1}", fromResource.[GetType]().FullName, toResourceType.FullName))
			End Select

			Return convertedResource
		End Function

		Public Function ConvertNetworkValueToIP2(fromResource As BacnetIPNetworkValueResource, project As Project, platform As Platforms.Platform) As IP2BacnetNetworkValueResource
			' The policy list is read before GetOrCreate runs. A policy absent from this list must
			' have been created by this call, so only that one is deleted when the value cannot be
			' created; a reused policy is left alone.
			Dim existingPolicies As List(Of IP2BacnetNetworkPolicyResource) = project.ResourceManager.GetResources(Of IP2BacnetNetworkPolicyResource)(True)
			Dim networkPolicy As IP2BacnetNetworkPolicyResource = Me.GetOrCreateIP2NetworkPolicyResource(fromResource, project)
			If networkPolicy Is Nothing Then
				Return Nothing
			End If

			Dim networkValue As IP2BacnetNetworkValueResource = Me.CreateIP2NetworkValueResource(fromResource, project)
			If networkValue Is Nothing Then
				If Not existingPolicies.Contains(networkPolicy) Then
					networkPolicy.Delete()
				End If
				Return Nothing
			End If

			' Updates common values
			networkValue.Policy.Value = networkPolicy.Index
			networkValue.Policy.Save()

			Return networkValue
		End Function

		Private Function CreateIP2NetworkPolicyResource(fromResource As BacnetIPNetworkValueResource) As IP2BacnetNetworkPolicyResource
			' With no project, the policy is built with index -1 and never registered. It serves
			' only as a template for FindIP2NetworkPolicyResource, so a match adds nothing to the
			' project.
			Return Me.CreateIP2NetworkPolicyResource(fromResource, Nothing)
		End Function

		Private Function CreateIP2NetworkPolicyResource(fromResource As BacnetIPNetworkValueResource, project As Project) As IP2BacnetNetworkPolicyResource
			' Creates a new resource
			Dim toResource As IP2BacnetNetworkPolicyResource
			If project Is Nothing Then
				toResource = New IP2BacnetNetworkPolicyResource(-1)
			Else
				toResource = DirectCast(project.ResourceManager.CreateNextResource(GetType(IP2BacnetNetworkPolicyResource), Nothing, String.Empty, True), IP2BacnetNetworkPolicyResource)
			End If
			If toResource Is Nothing Then
				Return Nothing
			End If

			' The Finally block also runs when the Catch has deleted the resource and returned
			' Nothing.
			Try
				toResource.SuspendEvents()
				toResource.BeginUpdate()
				NLog.LogManager.GetLogger("PlatformTraceSource").Info($"Copying resource '{fromResource.GetDefaultNameToDisplay()}' into resource '{toResource.GetDefaultNameToDisplay()}'.")
				Me.CopyToIP2NetworkPolicyResource(fromResource, toResource)
			Catch ex As Exception
				NLog.LogManager.GetLogger("PlatformTraceSource").[Error](String.Format($"Unable to copy resource '{fromResource.GetDefaultNameToDisplay()}' into resource '{toResource.GetDefaultNameToDisplay()}'."), ex)
				toResource.Delete()
				Return Nothing
			Finally
				toResource.EndUpdate()
				toResource.Save()
				toResource.ResumeEvents()
			End Try

			Return toResource
		End Function

		Private Function FindIP2NetworkPolicyResource(project As Project, networkPolicyResource As IP2BacnetNetworkPolicyResource) As IP2BacnetNetworkPolicyResource
			' The template itself is excluded. Every property except ObjectName and
			' ObjectDescription must be equal, and the first full match is returned. Example: a
			' policy differing only in ObjectName matches, but one with a different PollInterval
			' does not. Properties are looked up on the template by the existing item's property
			' names.
			For Each item In project.ResourceManager.GetResources(Of IP2BacnetNetworkPolicyResource)(True).Where(Function(v) v IsNot networkPolicyResource)
				Dim isSameType As Boolean = True
				For Each prop In item.Properties.Where(Function(p) p.Name <> "ObjectName" AndAlso p.Name <> "ObjectDescription")
					If prop.Value <> networkPolicyResource.Properties(prop.Name).Value Then
						isSameType = False
						Exit For
					End If
				Next

				If isSameType Then
					Return item
				End If
			Next

			Return Nothing
		End Function

		Private Function GetOrCreateIP2NetworkPolicyResource(fromResource As BacnetIPNetworkValueResource, project As Project) As IP2BacnetNetworkPolicyResource
			Dim networkPolicyResource As IP2BacnetNetworkPolicyResource = Me.CreateIP2NetworkPolicyResource(fromResource)
			If networkPolicyResource Is Nothing Then
				Return Nothing
			End If

			NLog.LogManager.GetLogger("PlatformTraceSource").Info($"Try finding a compatible '{ResourceManager.GetResourceDisplayName(GetType(IP2BacnetNetworkPolicyResource))}' resource to reuse.")
			networkPolicyResource = Me.FindIP2NetworkPolicyResource(project, networkPolicyResource)
			If networkPolicyResource Is Nothing Then
				NLog.LogManager.GetLogger("PlatformTraceSource").Info("No existing compatible resource found. Creating a new one...")
			Else
				NLog.LogManager.GetLogger("PlatformTraceSource").Info($"Existing compatible resource found. '{networkPolicyResource.GetDefaultNameToDisplay()}' will be use.")
			End If

			' The binary If creates the project policy only when no match was found. The template
			' is discarded in both cases.
			Return If(networkPolicyResource, Me.CreateIP2NetworkPolicyResource(fromResource, project))
		End Function

		''' <summary>
		''' Only settings relevant to the value's direction and operation are carried over. Example:
		''' Direction Both, Operation ChangeOfValue and ReadMethod SubscribeCOV copy ConfirmedCov,
		''' CovSubscriptionTime, MaxReceiveTime and UpdateInterval→PollInterval, then
		''' MinSendTime→CovMinSendTime and CovIncrement.
		''' </summary>
		Private Sub CopyToIP2NetworkPolicyResource(fromResource As BacnetIPNetworkValueResource, toResource As IP2BacnetNetworkPolicyResource)
			If fromResource.Direction = BacnetIPNetworkValueDirection.Read OrElse fromResource.Direction = BacnetIPNetworkValueDirection.Both Then
				' Read settings are copied only for the Read and ChangeOfValue operations; any
				' other operation leaves the template's read fields at their defaults.
				If fromResource.Operation.Value = BacnetIPNetworkValueOperation.Read OrElse fromResource.Operation.Value = BacnetIPNetworkValueOperation.ChangeOfValue Then
					toResource.ReadMethod.Value = fromResource.ReadMethod.Value
					Select Case fromResource.ReadMethod.Value
						Case BacnetIPNetworkValueReadMethod.Poll
							toResource.PollInterval.Value = fromResource.UpdateInterval.Value
							Exit Select
						Case BacnetIPNetworkValueReadMethod.SubscribeCOV
							toResource.ConfirmedCov.Value = fromResource.ConfirmedCov.Value
							toResource.CovSubscriptionTime.Value = fromResource.CovSubscriptionTime.Value
							toResource.MaxReceiveTime.Value = fromResource.MaxReceiveTime.Value
							toResource.PollInterval.Value = fromResource.UpdateInterval.Value
							Exit Select
						Case BacnetIPNetworkValueReadMethod.ReceiveBroadcast
							toResource.MaxReceiveTime.Value = fromResource.MaxReceiveTime.Value
							toResource.PollInterval.Value = fromResource.UpdateInterval.Value
							Exit Select
					End Select
				End If
			End If

			If fromResource.Direction = BacnetIPNetworkValueDirection.Write OrElse fromResource.Direction = BacnetIPNetworkValueDirection.Both Then
				If fromResource.Operation.Value = BacnetIPNetworkValueOperation.Write Then
					' For plain writes, the IP update interval becomes the COV minimum send time.
					toResource.CovMinSendTime.Value = fromResource.UpdateInterval.Value
					' Keeps CovPeriod from going below CovMinSendTime. Example: a CovPeriod of 10
					' with a CovMinSendTime of 30 becomes 30, while a CovPeriod of 60 stays 60.
					toResource.CovPeriod.Value = If(toResource.CovPeriod.Value >= toResource.CovMinSendTime.Value, toResource.CovPeriod.Value, toResource.CovMinSendTime.Value)
				End If
				If fromResource.Operation.Value = BacnetIPNetworkValueOperation.ChangeOfValue Then
					toResource.CovMinSendTime.Value = fromResource.MinSendTime.Value
					' Same clamp as the Write branch, applied to the ChangeOfValue minimum send
					' time.
					toResource.CovPeriod.Value = If(toResource.CovPeriod.Value >= toResource.CovMinSendTime.Value, toResource.CovPeriod.Value, toResource.CovMinSendTime.Value)
					toResource.CovIncrement.Value = fromResource.CovIncrement.Value
				End If
			End If
		End Sub

		Private Function CreateIP2NetworkValueResource(fromResource As BacnetIPNetworkValueResource, project As Project) As IP2BacnetNetworkValueResource
			' Creates a new resource
			Dim toResource As IP2BacnetNetworkValueResource = DirectCast(project.ResourceManager.CreateInactiveResource(GetType(IP2BacnetNetworkValueResource), fromResource.Index), IP2BacnetNetworkValueResource)
			If toResource Is Nothing Then
				Return Nothing
			End If

			Try
				toResource.SuspendEvents()
				toResource.BeginUpdate()
				NLog.LogManager.GetLogger("PlatformTraceSource").Info($"Copying resource '{fromResource.GetDefaultNameToDisplay()}' infos into resource '{toResource.GetDefaultNameToDisplay()}'.")
				' The generic copy carries over the shared fields. The policy link is set
				' afterwards by ConvertNetworkValueToIP2.
				AdvancedResourceCopyRule.CopyResource(fromResource, toResource, False)
			Catch ex As Exception
				NLog.LogManager.GetLogger("PlatformTraceSource").[Error](String.Format($"Unable to copy resource '{fromResource.GetDefaultNameToDisplay()}' into resource '{toResource.GetDefaultNameToDisplay()}'."), ex)
				toResource.Delete()
				Return Nothing
			Finally
				toResource.EndUpdate()
				toResource.Save()
				toResource.ResumeEvents()
			End Try

			Return toResource
		End Function

		Public Function ConvertNetworkValueFromIP2(fromResource As IP2BacnetNetworkValueResource, project As Project, platform As Platforms.Platform) As BacnetIPNetworkValueResource
			' The value is created before the policy is read so that
			' CopyFromIP2NetworkPolicyResource can branch on its copied Direction and Operation.
			' If no policy is found, the value keeps only what the generic copy and the operation
			' remapping gave it.
			Dim toResource As BacnetIPNetworkValueResource = Me.CreateIPNetworkValueResource(fromResource, project)
			If toResource Is Nothing Then
				Return Nothing
			End If

			Dim networkPolicy As IP2BacnetNetworkPolicyResource = Me.GetIP2NetworkPolicyResource(fromResource, project)
			If networkPolicy IsNot Nothing Then
				Me.UpdateFromIP2NetworkPolicyResource(networkPolicy, toResource)
			End If

			Return toResource
		End Function

		Private Function CreateIPNetworkValueResource(fromResource As IP2BacnetNetworkValueResource, project As Project) As BacnetIPNetworkValueResource
			' Creates a new resource
			Dim toResource As BacnetIPNetworkValueResource = DirectCast(project.ResourceManager.CreateInactiveResource(GetType(BacnetIPNetworkValueResource), fromResource.Index), BacnetIPNetworkValueResource)
			If toResource Is Nothing Then
				Return Nothing
			End If

			Try
				toResource.SuspendEvents()
				toResource.BeginUpdate()
				NLog.LogManager.GetLogger("PlatformTraceSource").Info($"Copying resource '{fromResource.GetDefaultNameToDisplay()}' infos into resource '{toResource.GetDefaultNameToDisplay()}'.")
				AdvancedResourceCopyRule.CopyResource(fromResource, toResource, False)
				' Runs after the generic copy so that the remapped operation overwrites the copied
				' one.
				Me.UpdateIPNetworkValueResourceUnsupportedOperation(fromResource, toResource)
			Catch ex As Exception
				NLog.LogManager.GetLogger("PlatformTraceSource").[Error](String.Format($"Unable to copy resource '{fromResource.GetDefaultNameToDisplay()}' into resource '{toResource.GetDefaultNameToDisplay()}'."), ex)
				toResource.Delete()
				Return Nothing
			Finally
				toResource.EndUpdate()
				toResource.Save()
				toResource.ResumeEvents()
			End Try

			Return toResource
		End Function

		Private Sub UpdateIPNetworkValueResourceUnsupportedOperation(fromResource As IP2BacnetNetworkValueResource, networkValueResource As BacnetIPNetworkValueResource)
			' ChangeOfString becomes Read and ChangeOfBitString becomes ChangeOfState. Every other
			' operation keeps the copied value.
			Select Case fromResource.Operation.Value
				Case BacnetIPNetworkValueOperation.ChangeOfString
					networkValueResource.Operation.Value = BacnetIPNetworkValueOperation.Read
					Exit Select
				Case BacnetIPNetworkValueOperation.ChangeOfBitString
					networkValueResource.Operation.Value = BacnetIPNetworkValueOperation.ChangeOfState
					Exit Select
			End Select
		End Sub

		Private Sub UpdateFromIP2NetworkPolicyResource(networkPolicyResource As IP2BacnetNetworkPolicyResource, networkValueResource As BacnetIPNetworkValueResource)
			' Unlike the creation methods, a failed copy here is only logged. The value resource
			' is kept and still saved.
			Try
				networkValueResource.SuspendEvents()
				networkValueResource.BeginUpdate()
				NLog.LogManager.GetLogger("PlatformTraceSource").Info($"Copying resource '{networkPolicyResource.GetDefaultNameToDisplay()}' infos into resource '{networkValueResource.GetDefaultNameToDisplay()}'.")
				Me.CopyFromIP2NetworkPolicyResource(networkPolicyResource, networkValueResource)
			Catch ex As Exception
				NLog.LogManager.GetLogger("PlatformTraceSource").[Error](String.Format($"Unable to copy resource '{networkPolicyResource.GetDefaultNameToDisplay()}' into resource '{networkValueResource.GetDefaultNameToDisplay()}'."), ex)
			Finally
				networkValueResource.EndUpdate()
				networkValueResource.Save()
				networkValueResource.ResumeEvents()
			End Try
		End Sub

		Private Function GetIP2NetworkPolicyResource(fromResource As IP2BacnetNetworkValueResource, project As Project) As IP2BacnetNetworkPolicyResource
			' Searches only the resource manager's UnsupportedResources for a policy whose Index
			' equals the value's Policy. It returns Nothing when none matches.
			Return project.ResourceManager.UnsupportedResources.OfType(Of IP2BacnetNetworkPolicyResource)().FirstOrDefault(Function(nv) nv.Index = fromResource.Policy.Value)
		End Function

		''' <summary>
		''' Mirrors CopyToIP2NetworkPolicyResource, but the branches test the target's Direction and
		''' Operation, which were already set by the copy and remapping. CovPeriod has no IP
		''' counterpart and is not carried back.
		''' </summary>
		Private Sub CopyFromIP2NetworkPolicyResource(fromResource As IP2BacnetNetworkPolicyResource, toResource As BacnetIPNetworkValueResource)
			If toResource.Direction = BacnetIPNetworkValueDirection.Read OrElse toResource.Direction = BacnetIPNetworkValueDirection.Both Then
				If toResource.Operation.Value = BacnetIPNetworkValueOperation.Read OrElse toResource.Operation.Value = BacnetIPNetworkValueOperation.ChangeOfValue Then
					toResource.ReadMethod.Value = fromResource.ReadMethod.Value
					Select Case toResource.ReadMethod.Value
						Case BacnetIPNetworkValueReadMethod.Poll
							toResource.UpdateInterval.Value = fromResource.PollInterval.Value
							Exit Select
						Case BacnetIPNetworkValueReadMethod.SubscribeCOV
							toResource.ConfirmedCov.Value = fromResource.ConfirmedCov.Value
							toResource.CovSubscriptionTime.Value = fromResource.CovSubscriptionTime.Value
							toResource.MaxReceiveTime.Value = fromResource.MaxReceiveTime.Value
							toResource.UpdateInterval.Value = fromResource.PollInterval.Value
							Exit Select
						Case BacnetIPNetworkValueReadMethod.ReceiveBroadcast
							toResource.MaxReceiveTime.Value = fromResource.MaxReceiveTime.Value
							toResource.UpdateInterval.Value = fromResource.PollInterval.Value
							Exit Select
					End Select
				End If
			End If

			If toResource.Direction = BacnetIPNetworkValueDirection.Write OrElse toResource.Direction = BacnetIPNetworkValueDirection.Both Then
				If toResource.Operation.Value = BacnetIPNetworkValueOperation.Write Then
					' The write branch reverses the forward mapping, so CovMinSendTime returns to
					' UpdateInterval.
					toResource.UpdateInterval.Value = fromResource.CovMinSendTime.Value
				End If
				If toResource.Operation.Value = BacnetIPNetworkValueOperation.ChangeOfValue Then
					' For ChangeOfValue, CovMinSendTime returns to MinSendTime and CovIncrement is
					' copied unchanged.
					toResource.MinSendTime.Value = fromResource.CovMinSendTime.Value
					toResource.CovIncrement.Value = fromResource.CovIncrement.Value
				End If
			End If
		End Sub

	End Class

	Public Class IP2BacnetNotificationClassResourceConversionHelper
		''' <summary>
		''' Empties the email recipient list when the resource is an IP2 notification class
		''' resource. Any other resource type is left untouched.
		''' </summary>
		Public Shared Sub ConvertEmailRecipients(toResource As AdvancedConfigurableResource)
			Dim networkValueResource = TryCast(toResource, IP2BacnetNotificationClassResource)
			If networkValueResource IsNot Nothing Then
				networkValueResource.EmailRecipients.Value.Clear()
			End If
		End Sub
	End Class
End Namespace
