' Keeps a BACnet device's LCD screen configuration block in one binary property, sized from the
' device template's "LcdConfig" memory-map entry and filled by compiling the project's LCD setup
' with BacnetLcdScreenConfigurationManager. Setup creates an inactive
' BacnetLcdScreenCustomizableResource at index 0 and associates it with this resource. Save,
' Cancel, HasChanged, InitChanges and Delete reach that resource by looking up relations. The
' compiled bytes are rebuilt when changes are reset and again just before the property is
' streamed, so a device write uses the project's state at write time. Project insertion copies or
' merges the customizable resource into the receiving project.
#Region "Imports"

Imports System.IO.Ports
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.CodeLibrary
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.Bacnet
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Tasks
Imports Braretix.Network.Data.Bacnet.Services
Imports Braretix.Shared.DeviceLink
Imports Braretix.Shared.Properties
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Gpl.Model.CodeLibrary.Parsing
Imports Braretix.Gpl.Model.CodeLibrary.Parsing.Symbols
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared.Runtime
Imports Braretix.Gpl.Model.Declarations
Imports System.ComponentModel
Imports System.Xml.Linq

#End Region

Namespace Configuration.Bacnet

	''' <summary>
	''' The "LcdConfig" component name is what BacnetResource reads from this attribute to find the
	''' memory-map entry when reading or writing the device file.
	''' </summary>
	<ResourceConfigurationInfo("LcdConfig"), Serializable()>
	<System.ComponentModel.Description("Lcd Screen")>
	<DefaultResourceMode(ResourceMode.SingleIndex Or ResourceMode.SingleResource Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed)>
	Public Class BacnetLcdScreenResource
		Inherits BacnetResource
		Implements ICustomProjectResourceInsertion

#Region "Properties"

#Region "Read-Write"

		Public ReadOnly Property ConfigurationData As BinaryProperty
			Get
				' Looks the property up by name, so the key must match the name registered in
				' InitializeProperties.
				Return DirectCast(Me.Properties.Item("ConfigurationData"), BinaryProperty)
			End Get
		End Property
#End Region

#End Region

#Region "Constructor"

		Public Sub New(ByVal index As Int32)
			MyBase.New(index)
		End Sub

		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			MyBase.New(info, context)
		End Sub

#End Region

#Region "Resource Handling"

		Protected Overrides Sub InitializeProperties()
			Me.Properties.Add(New BinaryProperty(Me, "ConfigurationData"))
			' The value is rebuilt from the project by InitChanges and WriteDataPropertyToStream
			' rather than kept with the serialized resource.
			Me.ConfigurationData.CanBeSerialized = False
			' InternalConfigureDevice also forces padding off during device writes and then
			' restores whatever value was set before.
			Me.ConfigurationData.AutoPadding = False
		End Sub

		Protected Overrides Sub InternalSetupResource()
			MyBase.InternalSetupResource()

			Dim mapComponent As Platforms.Common.DeviceTemplates.MemoryMapComponent = DirectCast(Me.DevicePlatform, Platforms.Bacnet.BacnetPlatform).DeviceTemplate.GetComponent(GetType(Platforms.Common.DeviceTemplates.MemoryMapComponent))
			' NumberOfBytes becomes the element length of the template entry, and GetCompiledData
			' and ValidateConfiguration compare the compiled size against it.
			Me.ConfigurationData.NumberOfBytes = mapComponent.GetEntry("LcdConfig").ElementLength

			' Must follow the size assignment, because the trimming check in GetCompiledData reads
			' NumberOfBytes.
			InitChanges()

			'add customized ConfigResource
			Dim customResource As BacnetLcdScreenCustomizableResource = DirectCast(Me.ResourceManager.CreateInactiveResource(GetType(BacnetLcdScreenCustomizableResource), 0), BacnetLcdScreenCustomizableResource)
			' The Association relation is what GetRelationsAsSource finds in Save, Cancel,
			' HasChanged, InitChanges and Delete.
			Me.ResourceManager.AddRelation(Me, customResource, ResourceRelationshipType.Association)
		End Sub

		Public Overrides Sub Save()

			' Associated customizable resources are saved before the base save runs.
			For Each resourceLink As ResourceRelationship In GetRelationsAsSource(GetType(BacnetLcdScreenCustomizableResource))
				CType(resourceLink.ToResource, BacnetLcdScreenCustomizableResource).Save()
			Next

			MyBase.Save()
		End Sub

		Public Overrides Sub Cancel()

			For Each resourceLink As ResourceRelationship In GetRelationsAsSource(GetType(BacnetLcdScreenCustomizableResource))
				CType(resourceLink.ToResource, BacnetLcdScreenCustomizableResource).Cancel()
			Next

			MyBase.Cancel()

			' After the base cancel, the compiled data is rebuilt and associated resources reset
			' their change tracking.
			InitChanges()
		End Sub

		''' <summary>
		''' Only associated customizable resources are asked; returns False when none is associated
		''' or none reports a change.
		''' </summary>
		Public Overrides Function HasChanged() As Boolean

			For Each resourceLink As ResourceRelationship In GetRelationsAsSource(GetType(BacnetLcdScreenCustomizableResource))
				If CType(resourceLink.ToResource, BacnetLcdScreenCustomizableResource).HasChanged() Then
					Return True
				End If
			Next

			Return False
		End Function

		Public Sub InitChanges()
			' A compile failure is logged and leaves the previous value in place, and the
			' associated resources are still reset afterwards.
			Try
				Me.ConfigurationData.Value = GetCompiledData(True)
			Catch ex As Exception
				ErrorManager.LogErrorBackgroundOnly(ex)
			End Try

			For Each resourceLink As ResourceRelationship In GetRelationsAsSource(GetType(BacnetLcdScreenCustomizableResource))
				CType(resourceLink.ToResource, BacnetLcdScreenCustomizableResource).InitChanges()
			Next
		End Sub

		Protected Overrides Sub InternalConfigureDevice(platform As Platform)
			' The current padding setting is saved and put back in Finally, so an exception during
			' the base write cannot leave padding switched off.
			Dim autoPaddingValue As Boolean = Me.ConfigurationData.AutoPadding

			Me.ConfigurationData.AutoPadding = False
			Try
				MyBase.InternalConfigureDevice(platform)
			Finally
				Me.ConfigurationData.AutoPadding = autoPaddingValue
			End Try
		End Sub

		Protected Overrides Sub WriteDataPropertyToStream(stream As IO.MemoryStream, prop As ResourceProperty)

			' The bytes are recompiled just before streaming, so the written data matches the
			' current project.
			If prop Is Me.ConfigurationData Then
				Me.ConfigurationData.Value = Me.GetCompiledData(True)
			End If

			MyBase.WriteDataPropertyToStream(stream, prop)
		End Sub

		''' <summary>
		''' With trimIfTooLarge set, output longer than NumberOfBytes is replaced by a new
		''' zero-filled 80-byte array rather than cut. With it cleared, the full output is returned
		''' so that ValidateConfiguration can measure the real size.
		''' </summary>
		Private Function GetCompiledData(ByVal trimIfTooLarge As Boolean) As Byte()

			Dim confMgr As New BacnetLcdScreenConfigurationManager(Me.Project, Me.DevicePlatform)
			Dim compiledData As Byte() = confMgr.GetCompiledData()
			If trimIfTooLarge AndAlso compiledData.Length > Me.ConfigurationData.NumberOfBytes Then
				compiledData = CType(Array.CreateInstance(GetType(Byte), 80), Byte())
			End If
			Return compiledData
		End Function

		Public Overrides Sub Delete()
			' The relation list is fetched once before any related resource is deleted.
			Dim resourceLinks As List(Of ResourceRelationship) = GetRelationsAsSource(GetType(BacnetLcdScreenCustomizableResource))

			For Each resourceLink As ResourceRelationship In resourceLinks
				resourceLink.ToResource.Delete()
			Next

			MyBase.Delete()
		End Sub

		Public Overrides Sub ValidateConfiguration(platform As Platform)
			MyBase.ValidateConfiguration(platform)

			' The size check runs only when the resource has users, and it uses the untrimmed
			' output. Exceeding the limit throws an exception with Warning severity.
			If Me.ResourceUsers.Count > 0 AndAlso Me.GetCompiledData(False).Length > Me.ConfigurationData.NumberOfBytes Then
				Throw New InvalidConfigurationException("The Lcd Screen configuration exceeds the maximum allowed size.", Nothing, Braretix.Gpl.Model.Compilation.ErrorSeverity.Warning)
			End If
		End Sub

		''' <summary>
		''' Prunes favorite groups from this project's customizable resource when the receiving
		''' project lacks them, and creates inactive customizable and main resources in the
		''' receiving project. Copies the configuration when overriding or when the receiver had
		''' none, then associates the two new resources.
		''' </summary>
		Private Function InsertIntoProject(placeHolderInsertHelper As CodeSnippetPlaceHolderInsertHelper, prj As Project, preferredIndex As Integer, overrideConfiguration As Boolean) As CustomProjectResourceInsertionResult Implements ICustomProjectResourceInsertion.InsertIntoProject
			'1. Validate Config resource
			Dim ConfigurationResource = DirectCast(Me.ResourceManager.GetResourceInfo(GetType(BacnetLcdScreenCustomizableResource), 0), BacnetLcdScreenCustomizableResource)

			'Remove GroupInfo that does not exist in receiver project (configuration may have changed)
			Dim groupNotExistsInProject As New List(Of Configuration.Common.LcdScreenFavoriteGroupInfo)()
			' Missing groups are gathered first and removed in a second loop, because the
			' collection cannot change while For Each enumerates it.
			For Each favoriteGroup As Configuration.Common.LcdScreenFavoriteGroupInfo In ConfigurationResource.ConfigHolder.FavoriteGroups
				If prj.ResourceManager.Favorites.Groups.Item(favoriteGroup.GroupName) Is Nothing Then
					groupNotExistsInProject.Add(favoriteGroup)
				End If
			Next

			For Each favGroup In groupNotExistsInProject
				ConfigurationResource.ConfigHolder.FavoriteGroups.Remove(favGroup)
			Next

			'Check if Config resource exists
			Dim configResourceNeedsToBeCreated As Boolean = prj.ResourceManager.GetResourceInfo(GetType(BacnetLcdScreenCustomizableResource), 0) Is Nothing

			'Add inactive Config resource to receiver project
			Dim customizableResource = DirectCast(prj.ResourceManager.CreateInactiveResource(GetType(BacnetLcdScreenCustomizableResource), 0), BacnetLcdScreenCustomizableResource)

			'Add inactive BacnetLcdScreenResource
			Dim mainResource As BacnetLcdScreenResource = DirectCast(prj.ResourceManager.CreateInactiveResource(GetType(BacnetLcdScreenResource), 0), BacnetLcdScreenResource)

			' Set to True only when the configuration is copied, and returned to the caller in the
			' insertion result.
			Dim configResourceNeedsToBeOverwritten As Boolean = False

			If customizableResource IsNot Nothing Then

				'Copy Config Resource over or combine
				If overrideConfiguration OrElse configResourceNeedsToBeCreated Then
					' Incoming bindings on the target are disposed before CopyTo overwrites it.
					ObjectPropertyBindingHelper.DisposeContainerIncommingBindings(customizableResource, True)
					Call ConfigurationResource.CopyTo(customizableResource)

					configResourceNeedsToBeOverwritten = True
				End If

			End If

			'Associate both resources
			prj.ResourceManager.AddRelation(mainResource, customizableResource, ResourceRelationshipType.Association)

			' The main resource is returned even when no copy took place; the flag tells the
			' caller whether the configuration was replaced.
			Return New CustomProjectResourceInsertionResult(mainResource, configResourceNeedsToBeOverwritten)
		End Function

#End Region

	End Class

End Namespace
