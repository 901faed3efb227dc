Imports System.Text.RegularExpressions
Imports Braretix.Gpl.Model.Configuration.Bacnet

Namespace CustomEnumerations
	''' <summary>
	''' With the defaults, both name and members are compared, case-sensitively, in the invariant
	''' culture.
	''' </summary>
	Public Class EnumerationCompareOptions
		Public Property ShouldCompareName As Boolean = True
		Public Property NameComparisonType As StringComparison = StringComparison.InvariantCulture
		Public Property ShouldCompareMembers As Boolean = True
		Public Property MemberTextValueComparisonType As StringComparison = StringComparison.InvariantCulture

		''' <summary>
		''' This instance is shared and mutable. Changing its properties changes every overload that
		''' uses Default, including calls passing Nothing options.
		''' </summary>
		Public Shared Property [Default] As New EnumerationCompareOptions
	End Class
	''' <summary>
	''' Static class that will be used to manage enumerations
	''' </summary>
	Public Class EnumerationHelper

		''' <summary>
		''' Gets the enumeration from key
		''' </summary>
		''' <param name="project">A project object.</param>
		''' <param name="managerKey">The manager key.</param>
		''' <param name="enumerationKey">The enumeration key.</param>
		''' <returns>Enumeration.</returns>
		Public Shared Function GetEnumeration(ByVal project As Project, ByVal managerKey As String, ByVal enumerationKey As String) As Enumeration

			Dim manager As IEnumerationManager = GetEnumerationManager(project, managerKey)

			' Unknown manager keys, and managers that need a missing project, give Nothing instead
			' of an exception.
			If manager Is Nothing Then
				Return Nothing
			End If

			Return manager.GetEnumerationFromKey(enumerationKey)
		End Function

		''' <summary>
		''' Gets the enumeration from key
		''' </summary>
		''' <param name="project">A project object.</param>
		''' <param name="enumerationFullKey">The enumeration full key.</param>
		''' <returns>Enumeration.</returns>
		Public Shared Function GetEnumeration(ByVal project As Project, enumerationFullKey As String) As Enumeration
			' "GE:Colors" gives manager "GE" and key "Colors". Without a colon the manager key is
			' "CustomEnum", which GetEnumerationManager maps to Nothing.
			Return GetEnumeration(project, GetManagerKey(enumerationFullKey), GetEnumerationKey(enumerationFullKey))
		End Function

		''' <summary>
		''' Gets the enumeration. The lookup order will be the provided manager order:
		''' </summary>
		''' <param name="project">A project object. If the project object is not given, we will not look for custom enumeration/state text</param>
		''' <param name="lookupManagerKeys">The lookup manager keys.</param>
		''' <param name="members">The members.</param>
		''' <param name="exactMembers">if set to <c>true</c>, only exact member matches are looked up.</param>
		''' <returns>Enumeration.</returns>
		Public Shared Function GetEnumeration(ByVal project As Project, ByVal lookupManagerKeys As String(), ByVal members As List(Of EnumMemberLookupInfo), exactMembers As Boolean) As Enumeration

			' The first pass asks every manager, in order, for an exact match. An exact match in a
			' later manager therefore beats a loose match in an earlier one.
			For Each managerKey In lookupManagerKeys
				Dim manager As IEnumerationManager = GetEnumerationManager(project, managerKey)

				If manager Is Nothing Then
					Continue For
				End If

				Dim enumeration As Enumeration = manager.GetEnumerationFromMembers(members, True)

				If enumeration IsNot Nothing Then
					Return enumeration
				End If
			Next

			' With exactMembers the loose second pass is skipped.
			If exactMembers Then
				Return Nothing
			End If

			For Each managerKey In lookupManagerKeys
				Dim manager As IEnumerationManager = GetEnumerationManager(project, managerKey)

				If manager Is Nothing Then
					Continue For
				End If

				Dim enumeration As Enumeration = manager.GetEnumerationFromMembers(members, False)

				If enumeration IsNot Nothing Then
					Return enumeration
				End If
			Next

			Return Nothing
		End Function

		''' <summary>
		''' Gets the enumeration manager.
		''' </summary>
		''' <param name="project">A project object.</param>
		''' <param name="managerKey">The manager key.</param>
		Public Shared Function GetEnumerationManager(ByVal project As Project, ByVal managerKey As String) As IEnumerationManager
			Select Case managerKey
				Case "DE"
					Return Lon.DrfEnumerationManager.Instance

				Case "CE"
					' Custom ("CE") and state text ("ST") lookups need a project; without one they
					' yield Nothing, and callers skip them.
					If project Is Nothing Then
						'Occurs in the EnumEditor case.
						Return Nothing
					Else
						Return project.CustomEnumerations
					End If

				Case "GE"
					Return GeneralEnumerationManager.Instance

				Case "ST"
					If project Is Nothing Then
						Return Nothing
					End If

					Dim resource As Configuration.ResourceManager = project.ResourceManager
					If resource Is Nothing Then
						Return Nothing
					End If

					' The state text manager comes from CreateInactiveResource with index 0, not
					' from the used resources.
					Return CType(resource.CreateInactiveResource(GetType(StateTextResource), 0), IEnumerationManager)

				Case Else
					Return Nothing
			End Select
		End Function

		''' <summary>
		''' Gets the enumeration full key.
		''' </summary>
		''' <param name="managerKey">The manager key.</param>
		''' <param name="enumerationKey">The enumeration key.</param>
		''' <returns>System.String.</returns>
		Public Shared Function GetEnumerationFullKey(ByVal managerKey As String, ByVal enumerationKey As String) As String
			' ("CE", "Enum12") gives "CE:Enum12"; GetManagerKey and GetEnumerationKey split it at
			' the first colon.
			Return managerKey & ":" & enumerationKey
		End Function

		''' <summary>
		''' Gets the manager key.
		''' </summary>
		''' <param name="enumerationFullKey">The enumeration full key.</param>
		''' <returns>System.String.</returns>
		Public Shared Function GetManagerKey(ByVal enumerationFullKey As String) As String
			' Only the first colon splits, so "A:B:C" gives manager "A" and key "B:C".
			Dim index As Integer = enumerationFullKey.IndexOf(":")
			If index >= 0 Then
				Return enumerationFullKey.Substring(0, index)
			Else
				Return "CustomEnum"
			End If
		End Function

		''' <summary>
		''' Gets the enumeration key.
		''' </summary>
		''' <param name="enumerationFullKey">The enumeration full key.</param>
		''' <returns>System.String.</returns>
		Public Shared Function GetEnumerationKey(ByVal enumerationFullKey As String) As String

			Dim key As String = String.Empty

			Dim index As Integer = enumerationFullKey.IndexOf(":")

			If index >= 0 Then
				key = enumerationFullKey.Substring(index + 1)
			Else
				key = enumerationFullKey
			End If

			Return key

		End Function

		''' <summary>
		''' Extracts the id of the enumeration from its key
		''' </summary>
		''' <param name="enumeration">The enumeration.</param>
		''' <returns>System.Int32.</returns>
		Public Shared Function ExtractEnumerationId(ByVal enumeration As Enumeration) As Integer

			Return ExtractEnumerationId(enumeration?.Key)
		End Function

		''' <summary>
		''' Extracts the id of the enumeration from its key by checking the existence of digits. 
		''' </summary>
		''' <param name="enumerationKey">System.String.</param>
		''' <returns>System.Int32.</returns>
		Public Shared Function ExtractEnumerationId(ByVal enumerationKey As String) As Integer
			If Not String.IsNullOrEmpty(enumerationKey) Then

				' At least one non-digit must come before the digits, and the first such run is
				' taken. For example, "Enum12" gives 12, "A1B2" gives 1 and "12" gives 0. A run
				' too long for Integer makes Integer.Parse throw.
				Dim match = Regex.Match(enumerationKey, "[^\d]+(?<Id>\d+)")

				If match.Groups("Id").Success Then

					Return Integer.Parse(match.Groups("Id").Value)

				End If

			End If

			Return 0
		End Function

		''' <summary>
		''' Determines whether [is custom enumeration] [the specified enumeration full key].
		''' </summary>
		''' <param name="enumerationFullKey">The enumeration full key.</param>
		''' <returns>true if [is custom enumeration] [the specified enumeration full key]; otherwise, false.</returns>
		Public Shared Function IsCustomEnumeration(ByVal enumerationFullKey As String) As Boolean
			If String.IsNullOrEmpty(enumerationFullKey) Then
				Return False
			End If

			' "ce:..." counts as custom, even though GetEnumerationManager maps only "CE".
			Return String.Equals(GetManagerKey(enumerationFullKey), "CE", StringComparison.InvariantCultureIgnoreCase)
		End Function

		''' <summary>
		''' Determines whether [is custom enumeration] [the specified enumeration].
		''' </summary>
		''' <param name="enumeration">The enumeration.</param>
		''' <returns>true if [is custom enumeration] [the specified enumeration]; otherwise, false.</returns>
		Public Shared Function IsCustomEnumeration(ByVal enumeration As Enumeration) As Boolean
			' A Nothing enumeration gives False.
			Return IsCustomEnumeration(enumeration?.FullKey)
		End Function

		''' <summary>
		''' Gets the all enumerations .
		''' </summary>
		''' <param name="project">A project object.</param>
		''' <param name="lookupManagerKeys">The lookup manager keys.</param>
		''' <param name="recurse">if set to <c>true</c> [recurse].</param>
		''' <returns>A list of <see cref="Enumeration"/>.</returns>
		Public Shared Function GetAllEnumerations(ByVal project As Project, ByVal lookupManagerKeys As String(), ByVal recurse As Boolean) As List(Of Enumeration)

			Dim result As New List(Of Enumeration)

			For Each managerKey In lookupManagerKeys

				Dim manager As IEnumerationManager = GetEnumerationManager(project, managerKey)

				If manager Is Nothing Then
					Continue For
				End If

				' Top-level enumerations come first, then groups depth-first. Duplicates across
				' managers are kept.
				result.AddRange(manager.Enumerations)

				If Not recurse Then
					Continue For
				End If

				' recurse has no effect on managers without groups.
				If Not manager.SupportsGroups Then
					Continue For
				End If

				For Each group As EnumerationGroup In manager.Groups
					result.AddRange(GetAllEnumerations(group, recurse))
				Next

			Next

			Return result
		End Function


		''' <summary>
		''' Gets all the enumeration from a given enumeration group
		''' </summary>
		''' <param name="group">The group.</param>
		''' <param name="recurse">if set to <c>true</c> [recurse].</param>
		''' <returns>List(Of Enumeration).</returns>
		Private Shared Function GetAllEnumerations(ByVal group As EnumerationGroup, ByVal recurse As Boolean) As List(Of Enumeration)
			Dim result As New List(Of Enumeration)

			result.AddRange(group.Enumerations)

			If recurse Then
				For Each subGroup As EnumerationGroup In group.Groups
					result.AddRange(GetAllEnumerations(subGroup, recurse))
				Next

			End If

			Return result

		End Function

		''' <summary>
		''' Compares two enumerations by name and by members and returns if they are similar.
		''' </summary>
		''' <param name="enumeration1">The enumeration to compare.</param>
		''' <param name="enumeration2">The other enumeration.</param>
		''' <returns><c>true</c> if the enumeration are equal with this signature, <c>false</c> otherwise.</returns>
		Public Shared Function AreEnumerationsSimilar(ByVal enumeration1 As Enumeration, ByVal enumeration2 As Enumeration) As Boolean
			Return AreEnumerationsSimilar(enumeration1, enumeration2, EnumerationCompareOptions.Default)
		End Function

		''' <summary>
		''' Compares two enumerations by name and by members and returns if they are similar.
		''' </summary>
		''' <param name="enumeration1">The enumeration to compare.</param>
		''' <param name="enumeration2">The other enumeration.</param>
		''' <returns><c>true</c> if the enumeration are equal with this signature, <c>false</c> otherwise.</returns>
		Public Shared Function AreEnumerationsSimilar(ByVal enumeration1 As Enumeration, ByVal enumeration2 As Enumeration, ByVal options As EnumerationCompareOptions) As Boolean
			' Covers both being Nothing, the same reference, and any Equals override on
			' Enumeration.
			If Object.Equals(enumeration1, enumeration2) Then
				Return True
			End If

			If enumeration1 Is Nothing AndAlso enumeration2 IsNot Nothing Then
				Return False
			End If

			If enumeration1 IsNot Nothing AndAlso enumeration2 Is Nothing Then
				Return False
			End If

			If options Is Nothing Then
				options = EnumerationCompareOptions.Default
			End If

			If options.ShouldCompareName AndAlso Not String.Equals(enumeration1.Name, enumeration2.Name, options.NameComparisonType) Then
				Return False
			End If

			If options.ShouldCompareMembers Then

				' Members are compared by position, so the same members in a different order are
				' not similar.
				If enumeration1.Members.Count <> enumeration2.Members.Count Then
					Return False
				End If

				For i As Integer = 0 To enumeration1.Members.Count - 1

					Dim member1 As IEnumerationMember = enumeration1.Members(i)
					Dim member2 As IEnumerationMember = enumeration2.Members(i)

					If Not String.Equals(member1.TextValue, member2.TextValue, options.MemberTextValueComparisonType) Then
						Return False
					End If

					' Both members must be of the same kind. Fixed members compare NumericValue;
					' range members compare StartValue and EndValue. Only an unknown kind in
					' enumeration1 throws; an unknown kind in enumeration2 returns False.
					Select Case (TypeOf member1 Is FixedValueEnumerationMember)
						Case True
							If Not TypeOf member2 Is FixedValueEnumerationMember Then
								Return False
							End If

							If Not CType(member1, FixedValueEnumerationMember).NumericValue = CType(member2, FixedValueEnumerationMember).NumericValue Then
								Return False
							End If

						Case False
							If (TypeOf member1 Is RangeEnumerationMember) Then
								If Not TypeOf member2 Is RangeEnumerationMember Then
									Return False
								End If

								If Not (CType(member1, RangeEnumerationMember).StartValue = CType(member2, RangeEnumerationMember).StartValue AndAlso CType(member1, RangeEnumerationMember).EndValue = CType(member2, RangeEnumerationMember).EndValue) Then
									Return False
								End If
							Else
								Throw New ArgumentException(String.Format("Unsupported enumeration member type ({0}", member1.[GetType]().Name))
							End If

					End Select

				Next

			End If

			Return True
		End Function


		''' <summary>
		''' Gets the similar enumerations.
		''' </summary>
		''' <param name="project">A project object.</param>
		''' <param name="lookupManagerKeys">The lookup manager keys.</param>
		''' <param name="enumeration">The enumeration.</param>
		''' <returns>List(Of Enumeration).</returns>
		Public Shared Function GetSimilarEnumerations(ByVal project As Project, ByVal lookupManagerKeys As String(), ByVal enumeration As Enumeration) As List(Of Enumeration)
			Return GetSimilarEnumerations(project, lookupManagerKeys, enumeration, EnumerationCompareOptions.Default)
		End Function

		''' <summary>
		''' Gets the similar enumerations.
		''' </summary>
		''' <param name="project">A project object.</param>
		''' <param name="lookupManagerKeys">The lookup manager keys.</param>
		''' <param name="enumeration">The enumeration.</param>
		''' <param name="options">The enumerations compare options</param>
		''' <returns>List(Of Enumeration).</returns>
		Public Shared Function GetSimilarEnumerations(ByVal project As Project, ByVal lookupManagerKeys As String(), ByVal enumeration As Enumeration, ByVal options As EnumerationCompareOptions) As List(Of Enumeration)
			Dim enumerations As New List(Of Enumeration)

			' A Nothing enumeration gives an empty list, not Nothing.
			If enumeration Is Nothing Then
				Return enumerations
			End If

			Dim allEnumerations As List(Of Enumeration) = GetAllEnumerations(project, lookupManagerKeys, True)

			If options Is Nothing Then
				options = EnumerationCompareOptions.Default
			End If

			' The name pre-filter only trims the list; AreEnumerationsSimilar checks the name
			' again.
			If options.ShouldCompareName Then
				allEnumerations = allEnumerations.Where(Function(e) String.Equals(e.Name, enumeration.Name, options.NameComparisonType)).ToList()
			End If

			For Each otherEnumeration As Enumeration In allEnumerations

				' The enumeration itself is included when one of the managers lists it, because
				' Object.Equals returns True for it.
				If AreEnumerationsSimilar(enumeration, otherEnumeration, options) Then
					enumerations.Add(otherEnumeration)
				End If

			Next
			Return enumerations
		End Function

    End Class
End Namespace
