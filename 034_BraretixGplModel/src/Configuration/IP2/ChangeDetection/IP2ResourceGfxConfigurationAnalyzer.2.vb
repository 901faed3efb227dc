' Decides whether a resource's project-side and device-side JSON configurations differ. Both
' public analysis methods first validate their inputs and build a fresh JsonDiffAnalyzer. They
' then parse both JSON strings and normalize a deep clone of each: transient references are
' dropped, and a default alarm flag is added for BACnet alarm providers. Finally they diff device
' against project. Brief analysis returns only a yes/no result, while detailed analysis also
' carries ChangeInfo built from the collected differences. Subclasses supply CanAnalyze and may
' override SetupDiffRules and NormalizeForAnalysis to change the rules or the normalization.
Imports Braretix.Shared.Json

Namespace Configuration.IP2.ChangeDetection
	''' <summary>
	''' Base class for configuration analyzers
	''' </summary>
	Public MustInherit Class IP2ResourceGfxConfigurationAnalyzer
		Implements IIP2ResourceConfigurationAnalyzer

		''' <inheritdoc />
		Public MustOverride Function CanAnalyze(ByVal resourceType As Type) As Boolean Implements IIP2ResourceConfigurationAnalyzer.CanAnalyze

#Region "Analysis"

#Region "Overloads"

		''' <summary>
		''' Passing these checks guarantees that the DirectCast to JsonResourceConfigurationData in
		''' both analysis methods cannot fail. The first failing check decides which exception and
		''' parameter name the caller sees.
		''' </summary>
		Private Sub ValidateCanAnalyze(ByVal resource As IIP2Resource, ByVal projectConfig As IResourceConfigurationData, ByVal deviceConfig As IResourceConfigurationData)
			If resource Is Nothing Then
				Throw New ArgumentNullException("resource", String.Format("{0} argument cannot be null", "resource"))
			End If

			' The null check must come before this one, because CanAnalyze is given
			' resource.GetType().
			If Not CanAnalyze(resource.GetType()) Then
				Throw New ArgumentException(String.Format("{0} cannot be use to analyze resources of type {1}", Me.GetType().FullName, resource.GetType().FullName), "resource")
			End If

			If projectConfig Is Nothing Then
				Throw New ArgumentNullException("projectConfig", String.Format("{0} argument cannot be null", "projectConfig"))
			End If

			If Not TypeOf projectConfig Is JsonResourceConfigurationData Then
				Throw New ArgumentException(String.Format("{0} cannot use project data of type {1} to perform analysis", Me.GetType().FullName, projectConfig.GetType().FullName), "projectConfig")
			End If

			If deviceConfig Is Nothing Then
				Throw New ArgumentNullException("deviceConfig", String.Format("{0} argument cannot be null", "deviceConfig"))
			End If

			If Not TypeOf deviceConfig Is JsonResourceConfigurationData Then
				Throw New ArgumentException(String.Format("{0} cannot use device data of type {1} to perform analysis", Me.GetType().FullName, deviceConfig.GetType().FullName), "deviceConfig")
			End If
		End Sub

#End Region

#Region "Brief Analysis"

		''' <inheritdoc />
		''' <remarks>Calling this method on project that are not checked out is allowed</remarks>
		Public Function PerformBriefAnalysis(ByVal resource As IIP2Resource, ByVal projectConfig As IResourceConfigurationData, ByVal deviceConfig As IResourceConfigurationData) As IP2ResourceConfigurationAnalysis Implements IIP2ResourceConfigurationAnalyzer.PerformBriefAnalysis
			ValidateCanAnalyze(resource, projectConfig, deviceConfig)

			' Passing True lets the diff stop at the first difference, since only a yes/no answer
			' is needed here.
			Dim analyzer As JsonDiffAnalyzer = CreateResourceDiffAnalyzer(resource, True)
			Dim changeInfo As ChangeInfo = Nothing

			' changeInfo is still filled by CheckForChanges, but this brief result does not use
			' it.
			Dim hasChanges As Boolean = CheckForChanges(analyzer, resource, DirectCast(projectConfig, JsonResourceConfigurationData).Data, DirectCast(deviceConfig, JsonResourceConfigurationData).Data, changeInfo)

			Return New IP2ResourceConfigurationAnalysis(resource, projectConfig, deviceConfig, hasChanges)
		End Function

#End Region

#Region "Detailed Analysis"

		''' <inheritdoc/>
		''' <remarks>Calling this method on project that are not checked out is allowed</remarks>
		Public Function PerformDetailedAnalysis(ByVal resource As IIP2Resource, ByVal projectConfig As IResourceConfigurationData, ByVal deviceConfig As IResourceConfigurationData) As IP2ResourceConfigurationDetailedAnalysis Implements IIP2ResourceConfigurationAnalyzer.PerformDetailedAnalysis
			ValidateCanAnalyze(resource, projectConfig, deviceConfig)

			' Passing False collects every difference, so the returned ChangeInfo can describe all
			' of them.
			Dim analyzer As JsonDiffAnalyzer = CreateResourceDiffAnalyzer(resource, False)
			Dim changeInfo As ChangeInfo = Nothing

			Dim hasChanges As Boolean = CheckForChanges(analyzer, resource, DirectCast(projectConfig, JsonResourceConfigurationData).Data, DirectCast(deviceConfig, JsonResourceConfigurationData).Data, changeInfo)

			Return New IP2ResourceConfigurationDetailedAnalysis(resource, projectConfig, deviceConfig, hasChanges, changeInfo)
		End Function

#End Region

#End Region

#Region "Configuration Check"

		Private Function CheckForChanges(ByVal diffAnalyzer As JsonDiffAnalyzer, ByVal resource As IIP2Resource, ByVal projectConfig As String, ByVal deviceConfig As String, ByRef info As ChangeInfo) As Boolean

			Dim diffs As JsonDiffCollection = Nothing
			' If parsing or diffing throws, the configurations are reported as changed, and the
			' formatter receives Nothing in place of a collection.
			If Not TryEvaluatingDifferences(diffAnalyzer, resource, projectConfig, deviceConfig, diffs) Then
				info = IP2ResourceGfxChangeInfoFormatter.FormatJsonDiffs(Nothing)
				Return True
			End If

			info = IP2ResourceGfxChangeInfoFormatter.FormatJsonDiffs(diffs)
			' After normalization, an empty collection means the two sides match; a collection
			' holding even one difference makes this return True.
			Return (diffs.Count <> 0)
		End Function

		Private Function TryEvaluatingDifferences(ByVal diffAnalyzer As JsonDiffAnalyzer, ByVal resource As IIP2Resource, ByVal projectConfig As String, ByVal deviceConfig As String, ByRef diffs As JsonDiffCollection) As Boolean
			Try
				' JObject.Parse throws on malformed JSON or on a root that is not an object, such
				' as an array; the Catch below turns that into a False result.
				Dim devConfig = Newtonsoft.Json.Linq.JObject.Parse(deviceConfig)
				Dim projConfig = Newtonsoft.Json.Linq.JObject.Parse(projectConfig)


				' The device configuration is the first argument. Because ObjectDiffMode is
				' KeysInFirstSection, swapping the two arguments can change which keys are
				' compared.
				diffs = diffAnalyzer.Analyze(NormalizeForAnalysis(devConfig, resource), NormalizeForAnalysis(projConfig, resource))
			Catch ex As Exception
				' Any exception is swallowed here and diffs stays Nothing, so the caller must not
				' read diffs on a False result.
				Return False
			End Try
			Return True
		End Function

#End Region

#Region "Diff Configuration"

		''' <summary>
		''' Creates an analyzer to be used with the given resource
		''' </summary>
		''' <param name="resource">The resource for which the analyzer is required</param>
		''' <returns>A new JsonDiff to be used with the given resource</returns>
		Private Function CreateResourceDiffAnalyzer(ByVal resource As IIP2Resource, ByVal stopOnFirstDiff As Boolean) As JsonDiffAnalyzer
			' A new analyzer is built on every call, so rules added by SetupDiffRules never pile
			' up across analyses.
			Dim analyzer = New JsonDiffAnalyzer() With {
				.StopOnFirstDiff = stopOnFirstDiff,
				.ObjectDiffMode = JsonDiffMode.KeysInFirstSection
			}

			SetupDiffRules(analyzer, resource)

			Return analyzer
		End Function

		Protected Overridable Sub SetupDiffRules(ByVal diffAnalyzer As JsonDiffAnalyzer, ByVal resource As IIP2Resource)
			' The pattern is anchored at both ends, so it ignores only top-level paths such as
			' references[3].url and not nested ones. An override that skips the base call loses
			' this rule.
			diffAnalyzer.Rules.Add(New JsonDiffIgnoreRule(New JsonDiffRegExPath("^references\[\d+\]\.url$")))
		End Sub

#End Region

#Region "Config Normalization"

		''' <summary>
		''' Normalizes the given config prior to using it in a JsonDiffAnalyzer
		''' </summary>
		''' <param name="config">The config to normalize</param>
		''' <returns>The normalized version of the config</returns>
		Protected Overridable Function NormalizeForAnalysis(ByVal config As Newtonsoft.Json.Linq.JObject, ByVal resource As IIP2Resource) As Newtonsoft.Json.Linq.JObject
			' Cloning leaves the parsed input untouched while the clone is pruned and extended,
			' and both sides go through the same steps.
			Dim normalized As Newtonsoft.Json.Linq.JObject = DirectCast(config.DeepClone(), Newtonsoft.Json.Linq.JObject)

			CleanupReferences(normalized)

			' Only resources implementing IBacnetIPAlarmProvider get the default alarm entry;
			' other resources are diffed as they are.
			If TypeOf resource Is Braretix.Gpl.Model.Configuration.IP.IBacnetIPAlarmProvider Then
				NormalizeAlarm(normalized)
			End If

			Return normalized
		End Function

		''' <summary>
		''' Removes all reference contained in the <paramref name="config"/> resource model that are found to be transient
		''' </summary>
		Private Sub CleanupReferences(ByVal config As Newtonsoft.Json.Linq.JObject)
			Dim references As Newtonsoft.Json.Linq.JArray = Braretix.Shared.Json.JsonTools.SelectToken(Of Newtonsoft.Json.Linq.JArray)(config, "references")
			' A configuration without a references array is left unchanged.
			If references Is Nothing Then
				Return
			End If

			' ToList takes a snapshot so entries can be removed from the live JArray during the
			' loop. OfType skips entries that are not JSON objects.
			For Each reference As Newtonsoft.Json.Linq.JObject In references.OfType(Of Newtonsoft.Json.Linq.JObject)().ToList()
				If (ShouldRemoveReference(reference)) Then
					reference.Remove()
				End If
			Next
		End Sub

		Private Function ShouldRemoveReference(ByVal reference As Newtonsoft.Json.Linq.JObject) As Boolean
			If (IsTransientReference(reference)) Then
				Return True
			End If

			Return False
		End Function

		Private Function IsTransientReference(ByVal reference As Newtonsoft.Json.Linq.JObject) As Boolean
			Dim transient As Boolean = False
			' When the transient flag is absent, the value stays False and the reference is kept.
			Braretix.Shared.Json.JsonTools.ReadIfAvailable(reference, "transient", transient)
			Return transient
		End Function

		Private Sub NormalizeAlarm(ByVal config As Newtonsoft.Json.Linq.JObject)
			Dim references As Newtonsoft.Json.Linq.JArray = Braretix.Shared.Json.JsonTools.SelectToken(Of Newtonsoft.Json.Linq.JArray)(config, "references")
			If references Is Nothing Then
				Return
			End If

			For Each reference As Newtonsoft.Json.Linq.JObject In references.OfType(Of Newtonsoft.Json.Linq.JObject)().ToList()
				If (ShouldNormalizeAlarm(reference)) Then
					' A body that is missing, or is a plain value rather than a container, leaves
					' the reference unchanged.
					Dim body = TryCast(Braretix.Shared.Json.JsonTools.SelectToken(reference, "body"), Newtonsoft.Json.Linq.JContainer)
					' An existing alarm element is never overwritten. Only a missing one gets
					' event-detection-enable set to False, so a side that omits alarm matches a
					' side that holds that default.
					If (body IsNot Nothing AndAlso Braretix.Shared.Json.JsonTools.SelectToken(Of Newtonsoft.Json.Linq.JContainer)(body, "alarm") Is Nothing) Then
						Braretix.Shared.Json.JsonTools.WriteElementValueFromPath(body, "alarm\event-detection-enable", False)
					End If
				End If
			Next
		End Sub

		Private Function ShouldNormalizeAlarm(ByVal reference As Newtonsoft.Json.Linq.JObject) As Boolean
			If (IsBacnetReference(reference)) Then
				Return True
			End If

			Return False
		End Function

		Private Function IsBacnetReference(ByVal reference As Newtonsoft.Json.Linq.JObject) As Boolean
			Dim url As String = String.Empty
			' A reference with no url is never treated as BACnet.
			If (Not Braretix.Shared.Json.JsonTools.ReadIfAvailable(reference, "url", url)) Then
				Return False
			End If

			' For example, a url beginning with "/services/bacnet/" qualifies, while
			' "/services/other/x" or the prefix without its trailing slash does not.
			Return url.StartsWith("/services/bacnet/")
		End Function

#End Region

	End Class
End Namespace
