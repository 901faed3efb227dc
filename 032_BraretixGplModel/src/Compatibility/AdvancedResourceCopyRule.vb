Imports Braretix.Shared.Xml
Imports Braretix.Shared.Tools
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Platforms

Namespace Compatibility
''' <summary>
''' Copies each FromType resource into a new ToType resource, either through a converter or by
''' creating an inactive resource and copying its properties. It then optionally converts favorites.
''' </summary>
Public Class AdvancedResourceCopyRule
	Inherits ProjectConversionRule

	Private m_FromType As Type
	Public Property FromType() As Type
		Get
			Return m_FromType
		End Get
		Set(ByVal value As Type)
			m_FromType = value
		End Set
	End Property

	Private m_ToType As Type
	Public Property ToType() As Type
		Get
			Return m_ToType
		End Get
		Set(ByVal value As Type)
			m_ToType = value
		End Set
	End Property

	Private m_ConverterType As Type
	Public Property ConverterType() As Type
		Get
			Return m_ConverterType
		End Get
		Set(ByVal value As Type)
			m_ConverterType = value
		End Set
	End Property

	''' <summary>
	''' Added to the source index when a target is created without a converter. For example, source
	''' index 3 with indexOffset 100 gives target index 103. Defaults to 0.
	''' </summary>
	Private m_IndexOffset As Integer

	Private m_UseResourceCopy As Boolean
	Public Property UseResourceCopy() As Boolean
		Get
			Return m_UseResourceCopy
		End Get
		Set(ByVal value As Boolean)
			m_UseResourceCopy = value
		End Set
	End Property

	Private m_CopyResourceFormat As Boolean
	Public Property CopyResourceFormat() As Boolean
		Get
			Return m_CopyResourceFormat
		End Get
		Set(ByVal value As Boolean)
			m_CopyResourceFormat = value
		End Set
	End Property

	Private m_ConvertFavorites As Boolean
	Public Property ConvertFavorites() As Boolean
		Get
			Return m_ConvertFavorites
		End Get
		Set(ByVal value As Boolean)
			m_ConvertFavorites = value
		End Set
	End Property

	Private m_FavoriteConverterType As Type
	Public Property FavoriteConverterType() As Type
		Get
			Return m_FavoriteConverterType
		End Get
		Set(ByVal value As Type)
			m_FavoriteConverterType = value
		End Set
	End Property

	Public Sub New()
	End Sub

	Public Sub New(xmlNode As Xml.XmlNode)
		MyBase.new(xmlNode)

		m_IndexOffset = XmlTools.GetattributeValue("indexOffset", xmlNode, 0)

		Dim tmpFrom As String = XmlTools.GetattributeValue("from", xmlNode)
		Dim tmpTo As String = XmlTools.GetattributeValue("to", xmlNode)
		Dim tmpConverterType As String = XmlTools.GetattributeValue("converter", xmlNode, String.Empty)
		' useResourceCopy defaults to false, while copyResourceFormat and convertFavorites default
		' to true. Any value other than "true" (case-insensitive) reads as false.
		m_UseResourceCopy = String.Equals(XmlTools.GetattributeValue("useResourceCopy", xmlNode, "false"), "true", StringComparison.InvariantCultureIgnoreCase)
		m_CopyResourceFormat = String.Equals(XmlTools.GetattributeValue("copyResourceFormat", xmlNode, "true"), "true", StringComparison.InvariantCultureIgnoreCase)
		m_ConvertFavorites = String.Equals(XmlTools.GetattributeValue("convertFavorites", xmlNode, "true"), "true", StringComparison.InvariantCultureIgnoreCase)
		Dim tmpFavoriteConverter As String = XmlTools.GetattributeValue("favoriteConverter", xmlNode, String.Empty)

		' A leading dot is shorthand for the Configuration namespace, so ".X" becomes
		' "Braretix.Gpl.Model.Configuration.X". Converter names expand into the Compatibility
		' namespace instead.
		If tmpFrom.StartsWith(".") Then
			tmpFrom = "Braretix.Gpl.Model.Configuration" & tmpFrom
		End If

		If tmpTo.StartsWith(".") Then
			tmpTo = "Braretix.Gpl.Model.Configuration" & tmpTo
		End If

		If tmpConverterType.StartsWith(".") Then
			tmpConverterType = "Braretix.Gpl.Model.Compatibility" & tmpConverterType
		End If

		If tmpFavoriteConverter.StartsWith(".") Then
			tmpFavoriteConverter = "Braretix.Gpl.Model.Compatibility" & tmpFavoriteConverter
		End If

		' Type.GetType returns Nothing for an unresolved name instead of throwing. When either
		' type is Nothing, InternalRun records no changes.
		m_FromType = Type.GetType(tmpFrom)
		m_ToType = Type.GetType(tmpTo)

		If String.IsNullOrEmpty(tmpConverterType) Then
			m_ConverterType = Nothing
		Else
			m_ConverterType = Type.GetType(tmpConverterType)
		End If

		If String.IsNullOrEmpty(tmpFavoriteConverter) Then
			FavoriteConverterType = Nothing
		Else
			FavoriteConverterType = Type.GetType(tmpFavoriteConverter)
		End If
	End Sub

	''' <summary>
	''' Handles each FromType resource that is not already ToType and passes the rule condition. A
	''' failed conversion, creation or favorite copy is swallowed so the remaining resources are
	''' still processed.
	''' </summary>
	Protected Overrides Function InternalRun(project As Project, platform As Platforms.Platform, parentOutput As ConversionRuleOutput) As ConversionRuleOutput
		' Create the output
		Dim output As New AdvancedResourceCopyRuleOutput(Me, ParentOutput)

		' Is there any definition in place?
		If m_FromType IsNot Nothing AndAlso m_ToType IsNot Nothing Then
			' Get all resources of the 'from' type
			Dim resources As List(Of ResourceUsageInfo) = project.ResourceManager.GetResources(m_FromType, True, True)

			' Create a copy for each resource
			For Each resource As AdvancedConfigurableResource In resources
				' Check if the resource can be transformed
				If resource.GetType() IsNot m_ToType AndAlso EvaluateConditionOnObject(resource) Then
					' Get the new resource
					Dim newResource As AdvancedConfigurableResource = Nothing

					' Case of nested rule
					If m_ConverterType IsNot Nothing Then
						' The converter type needs a public parameterless constructor and must
						' implement IResourceConverter. A new instance is created for each
						' resource.
						Dim converter As IResourceConverter = Activator.CreateInstance(m_ConverterType)

						' Try to convert the resource
						Try
							' The converter does the whole copy, so CopyResource is not called on
							' this path. A Nothing result records no change.
							newResource = converter.ConvertResourceTo(resource, m_ToType, project, platform)
						Catch ex As Exception
							' There was an error encountered while performing the conversion. Continue anyway.
						End Try

						' Did the user convert the resource?
						If newResource IsNot Nothing Then
							' Keep track of the change
							output.Changes.Add(New AdvancedResourceCopyChangeInfo(resource, newResource))
						End If
					Else
						' Try to create the resource
						Try
							' The target is created inactive at the source index plus
							' m_IndexOffset.
							newResource = project.ResourceManager.CreateInactiveResource(m_ToType, resource.Index + m_IndexOffset)
						Catch ex As Exception
							' There was an error encountered while creating the target resource. Continue anyway.
						End Try

						' Could we create the resource?
						If newResource IsNot Nothing Then
							' Yes, perform a copy of the configuration
							CopyResource(resource, newResource, UseResourceCopy, CopyResourceFormat)

							' Keep track of the change
							output.Changes.Add(New AdvancedResourceCopyChangeInfo(resource, newResource))
						End If
					End If

					' Do we have to convert favorites?
					If ConvertFavorites Then
						' Do we have a custom favorite converter type?
						Dim converter As FavoriteConverter = DirectCast(If(FavoriteConverterType Is Nothing, New FavoriteConverter(), Activator.CreateInstance(FavoriteConverterType)), FavoriteConverter)

						' Try to convert the favorite
						Try
							' When FavoriteConverterType is set, it must derive from
							' FavoriteConverter; otherwise the base FavoriteConverter is used.
							' Errors here are ignored.
							converter.ConvertFavorites(resource, newResource)
						Catch ex As Exception
							' There was an error encountered while copying the favorites. Continue anyway.
						End Try
					End If
				End If
			Next
		End If

		' Holds one change per produced target, in resource order.
		Return output
	End Function

	''' <summary>
	''' Overload chain defaults: the format is copied and no custom handlers run.
	''' </summary>
	Public Shared Sub CopyResource(source As AdvancedConfigurableResource, target As AdvancedConfigurableResource, useResourceCopy As Boolean)
		' Default behavior: Copy the format
		CopyResource(source, target, useResourceCopy, True)
	End Sub

	''' <summary>
	''' Performs a copy of a resource to another...
	''' </summary>
	''' <param name="source">Source resource to copy from</param>
	''' <param name="target">Target resource to copy to</param>
	Public Shared Sub CopyResource(source As AdvancedConfigurableResource, target As AdvancedConfigurableResource, useResourceCopy As Boolean, copyResourceFormat As Boolean)
		' Default behavior: Do not specify custom handlers
		CopyResource(source, target, useResourceCopy, Nothing, copyResourceFormat)
	End Sub

	''' <summary>
	''' Performs a copy of a resource to another...
	''' </summary>
	''' <param name="source">Source resource to copy from</param>
	''' <param name="target">Target resource to copy to</param>
	''' <param name="customHandlers">Collection of custom handler that will be executed after the resource copy. Can be Nothing.</param>
	Public Shared Sub CopyResource(source As AdvancedConfigurableResource, target As AdvancedConfigurableResource, useResourceCopy As Boolean, customHandlers As IEnumerable(Of IAdvancedResourceCopyRuleHandler))
		' Default behavior: Copy the format
		CopyResource(source, target, useResourceCopy, customHandlers, True)
	End Sub

	''' <summary>
	''' Performs a copy of a resource to another...
	''' </summary>
	''' <param name="source">Source resource to copy from</param>
	''' <param name="target">Target resource to copy to</param>
	''' <param name="customHandlers">Collection of custom handler that will be executed after the resource copy. Can be Nothing.</param>
	Public Shared Sub CopyResource(source As AdvancedConfigurableResource, target As AdvancedConfigurableResource, useResourceCopy As Boolean, customHandlers As IEnumerable(Of IAdvancedResourceCopyRuleHandler), copyResourceFormat As Boolean)
		' Disable any updates on the target resource
		target.SuspendEvents()
		' Events are suspended and an update is begun before any write. EndUpdate, Save and
		' ResumeEvents close this at the end, in that order.
		target.BeginUpdate()

		NLog.LogManager.GetLogger("PlatformTraceSource").Info("Copying resource '{0}' into resource '{1}'.", source.GetDefaultNameToDisplay(), target.GetDefaultNameToDisplay())

		' On fringe cases the resource is not setup... in this case, do not interrupt the process as other properties still have to be copied properly from the source to the target resource
		If source.DevicePlatform Is Nothing Then
			' A setup failure is ignored so the property copy still runs on a source that is not
			' set up.
			Try
				source.SetupResource()
			Catch
				' Continue...
			End Try
		End If

		' Do we use a specific copy?
		If useResourceCopy Then
			' Copy the full configuration
			source.CopyTo(target)
		Else
			' Next, iterate through all compatible properties and perform a copy
			For Each pptSource As ObjectProperty In source.Properties
				' Does this property have to be kept on clone?
				If Not pptSource.KeepDefaultOnClone Then
					' Try to find the property in the target resource
					Dim pptTarget As ObjectProperty = target.Properties(pptSource.Name)

					' Does this property exist on the target resource?
					If pptTarget IsNot Nothing Then
						' The property exists, is it writable?
						If Not pptTarget.IsReadOnly Then
							' Properties marked KeepDefaultOnClone, missing on the target, or
							' read-only keep their target values. Each copied property is saved on
							' its own, and a failure is logged without stopping the loop.
							Try
								' Yes, copy the content
								pptSource.CopyTo(pptTarget)
								pptTarget.Save()
							Catch ex As Exception
								' There was an error encountered while copying a property (property type mismatch, etc. Continue anyway.)
								NLog.LogManager.GetLogger("PlatformTraceSource").Info(String.Format("Failed to copy {0} {1} configuration", target.GetDefaultNameToDisplay(), pptTarget.Name))
							End Try
						End If
					End If
				End If
			Next
		End If

		' The custom handlers can override specific behavior of the resource copy
		If customHandlers IsNot Nothing Then
			' Handlers run after the general copy, in enumeration order, so they can overwrite
			' copied values. A non-Success result is only logged and never throws.
			For Each handler As IAdvancedResourceCopyRuleHandler In customHandlers
				' Execute the handler
				handler.Execute(source, target)

				' Check the result
				If handler.Result <> AdvancedResourceCopyRuleHandlerResult.Success Then
					NLog.LogManager.GetLogger("PlatformTraceSource").Info(String.Format("Failed to copy {0} {1} configuration", target.Name, handler.Name))
				End If
			Next
		End If

		' Copy the format
		If copyResourceFormat Then
			Try
				' The result of Clone() is assigned, not the source format object itself. A
				' Nothing source format sets the target format to Nothing.
				target.ResourceFormat = If(source.ResourceFormat Is Nothing, Nothing, source.ResourceFormat.Clone())
			Catch ex As Exception
				NLog.LogManager.GetLogger("PlatformTraceSource").Info(String.Format("Failed to copy {0} resource format", target.GetDefaultNameToDisplay()))
			End Try
		End If

		' Re-enable updates on the target resource
		target.EndUpdate()

		' Save the resource
		target.Save()

		' Resume events on the target resource
		target.ResumeEvents()
	End Sub
End Class

End Namespace
