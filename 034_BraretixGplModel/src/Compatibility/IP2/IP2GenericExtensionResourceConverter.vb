#Region "Imports"

Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Platforms

#End Region

Namespace Compatibility.IP2
''' <summary>
''' The two directions mirror each other, so a change to one usually needs the same change in the
''' other.
''' </summary>
Public Class IP2GenericExtensionResourceConverter
	Implements IResourceConverter

#Region "Implements IResourceConverter"

	''' <summary>
	''' Converts a resource to another type keeping the same index in the target resource name space
	''' </summary>
	''' <param name="fromResource">The resource to convert</param>
	''' <param name="toResourceType">The type of the resource to which we want to convert</param>
	''' <param name="project">The project containing the utility and platform resources</param>
	''' <param name="platform">The platform on which we are trying to map the resource.</param>
	Public Function ConvertResourceTo(fromResource As Configuration.AdvancedConfigurableResource, toResourceType As Type, project As Project, platform As Platform) As Configuration.AdvancedConfigurableResource Implements IResourceConverter.ConvertResourceTo
		' Cases are tested in order and the first match wins. IsAssignableFrom also accepts
		' subtypes of the target type.
		Select Case True

			Case TypeOf fromResource Is Configuration.IP.IPGenericExtensionResource AndAlso GetType(Configuration.IP2.IP2GenericExtensionResource).IsAssignableFrom(toResourceType)
				Return ConvertGenericExtensionFromIP(DirectCast(fromResource, Configuration.IP.IPGenericExtensionResource), project, platform)

			Case TypeOf fromResource Is Configuration.IP2.IP2GenericExtensionResource AndAlso GetType(Configuration.IP.IPGenericExtensionResource).IsAssignableFrom(toResourceType)
				Return ConvertGenericExtensionToIP(DirectCast(fromResource, Configuration.IP2.IP2GenericExtensionResource), project, platform)

			Case Else
				' Any other pairing throws, including a conversion within the same generation.
				Throw New Exception(String.Format("Unsupported conversion from {0} to {1}", fromResource.GetType().FullName, toResourceType.FullName))
		End Select
	End Function

#End Region

#Region "Methods"

	Private Function ConvertGenericExtensionFromIP(fromResource As IPGenericExtensionResource, project As Project, platform As Platform) As Configuration.IP2.IP2GenericExtensionResource
		'First Create as many inactive resources as required
		Dim toResource = DirectCast(project.ResourceManager.CreateInactiveResource(GetType(Configuration.IP2.IP2GenericExtensionResource), fromResource.Index), Configuration.IP2.IP2GenericExtensionResource)
		' Nothing is returned without copying anything when no inactive resource could be created
		' at the source's index.
		If toResource Is Nothing Then Return Nothing

		'Copy resource, use standard copy mechanism with a custom copy rule.
		Dim copyRule = New AdvancedResourceCopyRuleHandlerCollection(Of Configuration.IP.IPGenericExtensionResource, Configuration.IP2.IP2GenericExtensionResource)
		' Each handler sets the value on the target and then saves it.
		copyRule.AddHandler("SetObjectNameFromSource", Sub(fromRes, toRes)
														   toRes.ObjectName.FastSetValue(fromRes.ObjectName.Value)
														   toRes.ObjectName.Save()
													   End Sub)
		copyRule.AddHandler("SetMacAddressFromSource", Sub(fromRes, toRes)
														   toRes.MacAddress.FastSetValue(fromRes.MacAddress.Value)
														   toRes.MacAddress.Save()
													   End Sub)

		'Copy all points
		Dim keepDefault = fromResource.Points.KeepDefaultOnClone
		' The source's KeepDefaultOnClone is forced to True only for the duration of the copy. The
		' earlier value is saved first, and the Finally block puts it back even if CopyResource
		' throws, so the source resource is not left altered.
		fromResource.Points.KeepDefaultOnClone = True
		Try
			AdvancedResourceCopyRule.CopyResource(fromResource, toResource, False, copyRule)
		Finally
			fromResource.Points.KeepDefaultOnClone = keepDefault
		End Try

		Return toResource
	End Function

	Private Function ConvertGenericExtensionToIP(fromResource As Configuration.IP2.IP2GenericExtensionResource, project As Project, platform As Platform) As IPGenericExtensionResource
		'First Create as many inactive resources as required
		Dim toResource = DirectCast(project.ResourceManager.CreateInactiveResource(GetType(IPGenericExtensionResource), fromResource.Index), IPGenericExtensionResource)
		' Nothing is returned without copying anything when no inactive resource could be created
		' at the source's index.
		If toResource Is Nothing Then Return Nothing

		'Copy resource, use standard copy mechanism with a custom copy rule.
		Dim copyRule = New AdvancedResourceCopyRuleHandlerCollection(Of Configuration.IP2.IP2GenericExtensionResource, Configuration.IP.IPGenericExtensionResource)
		copyRule.AddHandler("SetObjectNameFromSource", Sub(fromRes, toRes)
														   toRes.ObjectName.FastSetValue(fromRes.ObjectName.Value)
														   toRes.ObjectName.Save()
													   End Sub)
		copyRule.AddHandler("SetMacAddressFromSource", Sub(fromRes, toRes)
														   toRes.MacAddress.FastSetValue(fromRes.MacAddress.Value)
														   toRes.MacAddress.Save()
													   End Sub)

		'Copy all points
		Dim keepDefault = fromResource.Points.KeepDefaultOnClone
		' Same temporary override as the IP-to-IP2 direction; the saved value is restored in
		' Finally whether or not the copy succeeds.
		fromResource.Points.KeepDefaultOnClone = True
		Try
			AdvancedResourceCopyRule.CopyResource(fromResource, toResource, False, copyRule)
		Finally
			fromResource.Points.KeepDefaultOnClone = keepDefault
		End Try

		Return toResource
	End Function

#End Region

End Class
End Namespace
