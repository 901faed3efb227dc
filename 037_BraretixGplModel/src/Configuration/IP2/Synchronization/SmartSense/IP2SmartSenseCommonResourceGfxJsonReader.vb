' Reads a SmartSense common resource from JSON request bodies while two resolution caches are in
' place. ReadConfigration opens injection scopes with new binding and gfx-configuration caches. It
' fills them from the "ReadBindingsReference" and "ReadGfxConfigurationsReference" bodies, then
' reads the resource itself through the "Read" request. The caches are filled first so that
' readers running inside the scopes during the "Read" step can look them up through the injection
' monitors. Once ReadConfigration returns, the scopes are closed.
Imports Newtonsoft.Json.Linq
Imports Braretix.Shared.Json
Imports Braretix.Shared.ObjectRead
Imports Braretix.Gpl.Model.Configuration.IP2.SmartSense
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Gpl.Model.Platforms.IP2.Rest

Namespace Configuration.IP2.Synchronization.SmartSense

	Public Class IP2SmartSenseCommonResourceGfxJsonReader
		Inherits IP2GfxConfigurableResourceJsonReader

		''' <summary>
		''' Narrows the base ObjectToRead to IP2SmartSenseCommonResource; the DirectCast throws if
		''' the base holds any other type.
		''' </summary>
		Public Shadows Property ObjectToRead() As IP2SmartSenseCommonResource
			Get
				Return DirectCast(MyBase.ObjectToRead, IP2SmartSenseCommonResource)
			End Get
			Set(ByVal value As IP2SmartSenseCommonResource)
				MyBase.ObjectToRead = value
			End Set
		End Property

		Public Overrides Function CanRead(objectType As Type) As Boolean
			Return GetType(IP2SmartSenseCommonResource).IsAssignableFrom(objectType)
		End Function

		Protected Overrides Sub ReadConfigration(node As JToken)
			' The nested scopes close in reverse order after all three reads, so the caches live
			' only for this call.
			Using New BindingResolutionCacheInjectionScope(New BindingResolutionCache())
				Using New GfxServiceDeviceConfigurationReferenceInfoResolutionCacheInjectionScope(New GfxServiceDeviceConfigurationReferenceInfoResolutionCache())
					ReadBindingsReferenceConfiguration(node)
					ReadGfxConfigurationsReferenceConfiguration(node)
					ReadSmartSenseCommonConfiguration(node)
				End Using
			End Using
		End Sub

		Private Sub ReadBindingsReferenceConfiguration(node As JToken)
			Dim bindingsCache As BindingResolutionCache = Nothing
			' The cache can only be found inside the scope opened by ReadConfigration, so calling
			' this outside it throws.
			If Not BindingResolutionCacheInjectionMonitor.TryGetResolutionCache(bindingsCache) Then
				Throw New InvalidOperationException("No binding resolution cache available.")
			End If
			' Clearing first leaves the cache holding only the bindings read from this node; a
			' missing body leaves it empty.
			bindingsCache.Bindings.Clear()
			Dim bindingsNode As JToken = GetRequestReferenceBodyNode(node, "ReadBindingsReference", False)
			If Not bindingsNode Is Nothing Then
				' Each property's value is one binding object, and the property name itself is not
				' used; for example {"b1": {"type": "Property", ...}} gives one PropertyBinding.
				For Each prop In bindingsNode.Children(Of JProperty)()
					Dim bindingNode As JToken = prop.Value
					Dim bindingType As String = Nothing
					If JsonTools.ReadIfAvailable(bindingNode, "type", bindingType) Then
						Dim binding As Binding = Nothing
						' The type name is matched ignoring case, so "controlelement" also works;
						' any other name throws JSonReadException.
						Select Case True
							Case String.Equals(bindingType, "ControlElement", StringComparison.InvariantCultureIgnoreCase)
								binding = New ControlElementBinding(ObjectToRead)
							Case String.Equals(bindingType, "Property", StringComparison.InvariantCultureIgnoreCase)
								binding = New PropertyBinding(ObjectToRead)
							Case Else
								Throw New [Shared].Json.JSonReadException(bindingNode, "type", $"Unsupported binding type {bindingType}.")
						End Select

						' The binding is added before its properties are read, so if
						' ReadFromJToken throws, a partly read binding stays in the cache.
						bindingsCache.Bindings.Add(binding)
						[Shared].Properties.ObjectJsonHelper.ReadFromJToken(binding, bindingNode, ReaderResolver)
					Else
						Throw New [Shared].Json.JSonReadException(bindingNode, "type", "Unable to read the binding type.")
					End If
				Next
			End If
		End Sub

		Private Sub ReadGfxConfigurationsReferenceConfiguration(node As JToken)
			Dim gfxCache As GfxServiceDeviceConfigurationReferenceInfoResolutionCache = Nothing
			If Not GfxServiceDeviceConfigurationReferenceInfoResolutionCacheInjectionMonitor.TryGetResolutionCache(gfxCache) Then
				Throw New InvalidOperationException("No gfx configuration resolution cache available.")
			End If
			gfxCache.GfxConfigurations.Clear()
			Dim bindingsNode As JToken = GetRequestReferenceBodyNode(node, "ReadGfxConfigurationsReference", False)
			If Not bindingsNode Is Nothing Then
				For Each prop In bindingsNode.Children(Of JProperty)()
					' The property name becomes the configuration id; for example "dev-3": ["a",
					' "b"] gives id "dev-3" with two reference paths.
					Dim gfx As New GfxServiceDeviceConfigurationReferenceInfo(prop.Name)
					Dim referencesNode = TryCast(prop.Value, JArray)
					' A value that is not an array still adds the configuration, but with no
					' reference paths.
					If Not referencesNode Is Nothing Then
						For Each refNode In referencesNode
							gfx.ReferencePaths.Add(refNode.ToString())
						Next
					End If

					gfxCache.GfxConfigurations.Add(gfx)
				Next
			End If
		End Sub

		Private Sub ReadSmartSenseCommonConfiguration(node As JToken)
			ReadRequestConfiguration(node, "Read",
				Sub(readerResolver As ObjectReaderResolver)
					' The reader is registered for the runtime type of ObjectToRead, so a subclass
					' instance is also read by IP2SmartSenseCommonResourceJsonReader.
					readerResolver.RegisterObjectReader(ObjectToRead.GetType(), GetType(IP2SmartSenseCommonResourceJsonReader))
				End Sub,
				True)
		End Sub
	End Class
End Namespace
