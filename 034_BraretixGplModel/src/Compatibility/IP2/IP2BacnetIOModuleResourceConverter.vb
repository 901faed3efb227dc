Imports System

Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Shared.Properties


Namespace Compatibility.IP2
	Public Class IP2BacnetIOModuleResourceConverter
		Implements IResourceConverter

		Public Function ConvertResourceTo(fromResource As Configuration.AdvancedConfigurableResource,
										  toResourceType As Type,
										  project As Project,
										  platform As Platforms.Platform) As Configuration.AdvancedConfigurableResource _
										  Implements IResourceConverter.ConvertResourceTo
			' As in the remote device converter, toResourceType may be the target type or any type
			' derived from it.
			If TypeOf fromResource Is BacnetIPIOModuleResource AndAlso GetType(IP2BacnetIOModuleResource).IsAssignableFrom(toResourceType) Then
				Return ConvertIOModuleFromIP(fromResource, project, platform)
			ElseIf TypeOf fromResource Is IP2BacnetIOModuleResource AndAlso GetType(BacnetIPIOModuleResource).IsAssignableFrom(toResourceType) Then
				Return ConvertIOModuleToIP(fromResource, project, platform)
			End If

			' Any other pairing throws instead of returning Nothing.
			Throw New Exception(String.Format("Unsupported conversion from {0} to {1}", fromResource.[GetType]().FullName, toResourceType.FullName))
		End Function


		''' <summary>
		''' Convert an IP Bacnet IO module into an IP2 Bacnet IO Module
		''' </summary>
		''' <param name="fromResource">The resource to copy properties from</param>
		''' <param name="project">The project to create the resources in</param>
		''' <param name="platform">The current platform (used to retrieve platform adapter settings).</param>
		Private Function ConvertIOModuleFromIP(fromResource As BacnetIPIOModuleResource, project As Project, platform As Platforms.Platform) As IP2BacnetIOModuleResource
			' The target takes the source's Index.
			Dim toResource = DirectCast(project.ResourceManager.CreateInactiveResource(GetType(IP2BacnetIOModuleResource), fromResource.Index), IP2BacnetIOModuleResource)

			If toResource IsNot Nothing Then
				Dim copyRuleHandlers = New AdvancedResourceCopyRuleHandlerCollection(Of BacnetIPIOModuleResource, IP2BacnetIOModuleResource)()
				' ModuleId is copied explicitly and then saved on the target property.
				copyRuleHandlers.AddHandler("SetModuleIdFromSource", Sub(fromRes, toRes)
																		 toRes.ModuleId.FastSetValue(fromRes.ModuleId.Value)
																		 DirectCast(toRes.ModuleId, ObjectProperty).Save()
																	 End Sub)

				AdvancedResourceCopyRule.CopyResource(fromResource, toResource, False, copyRuleHandlers)
				Return toResource
			End If

			' Reached only when creating the target returned Nothing.
			Return Nothing
		End Function


		''' <summary>
		''' Convert an IP2 Bacnet IO module into an IP Bacnet IO Module
		''' </summary>
		''' <param name="fromResource">The resource to copy properties from</param>
		''' <param name="project">The project to create the resources in</param>
		''' <param name="platform">The current platform (used to retrieve platform adapter settings).</param>
		Private Function ConvertIOModuleToIP(fromResource As IP2BacnetIOModuleResource, project As Project, platform As Platforms.Platform) As BacnetIPIOModuleResource
			Dim toResource = DirectCast(project.ResourceManager.CreateInactiveResource(GetType(BacnetIPIOModuleResource), fromResource.Index), BacnetIPIOModuleResource)

			If toResource IsNot Nothing Then
				' No handler is registered in this direction, so ModuleId is not set by a handler
				' here; only what CopyResource itself copies is carried over.
				AdvancedResourceCopyRule.CopyResource(fromResource, toResource, False)
				Return toResource
			End If

			Return Nothing
		End Function
	End Class
End Namespace
