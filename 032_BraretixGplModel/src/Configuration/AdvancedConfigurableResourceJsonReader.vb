' Reads an AdvancedConfigurableResource from a JSON tree by building on
' ObjectPropertyContainerJsonReader. The resource is held in BeginUpdate from the start of the
' read, then EndUpdate and Save run before the base class finishes. After the base reads virtual
' properties, the resource's format is derived only when it has none yet, through an overridable
' hook. Helpers turn a unit, a true/false text pair or a table of state texts into a PortFormat.
' The state-text helper may reuse a project enumeration or register a new one.
Imports System.Reflection
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Network.Data.Units
Imports Braretix.Shared
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq

Namespace Configuration
	''' <summary>
	''' Provides support to load <see cref="AdvancedConfigurableResource"/>(s) from JSON files.
	''' </summary>
	Public Class AdvancedConfigurableResourceJsonReader
		Inherits ObjectPropertyContainerJsonReader

#Region "Constants"

		''' <summary>
		''' Name of the JSON node containing the general informations (name, version, type, ...).
		''' </summary>
		Protected Const GeneralPropertyName = "General"

		Private Const FormatPropertyName = "Format"

#End Region ' Constants

#Region "Constructors"

#End Region ' Constructors

#Region "Properties"

		''' <summary>
		''' These keys are passed to EnumerationHelper.GetEnumeration when searching the project for
		''' an existing enumeration that matches the state texts.
		''' </summary>
		Private Shared _EnumerationManagerLookupKeys() As String = {"CE",
																	  "GE",
																	  "DE"}

		Protected Shared ReadOnly Property EnumerationManagerLookupKeys As String()
			Get
				Return _EnumerationManagerLookupKeys
			End Get
		End Property

		''' <summary>
		''' Information about the <see cref="AdvancedConfigurableResource"/> being read.
		''' </summary>
		Public Overloads Property ObjectToRead As AdvancedConfigurableResource
			Get
				' DirectCast throws if the base holds an object that is not an
				' AdvancedConfigurableResource.
				Return DirectCast(MyBase.ObjectToRead, AdvancedConfigurableResource)
			End Get
			Set(value As AdvancedConfigurableResource)
				MyBase.ObjectToRead = value
			End Set
		End Property

		Public Overrides ReadOnly Property DefaultJsonReaderTypeResolver As JsonReaderTypeResolver
			Get
				' Extends the base resolver with types found in this model assembly, so JSON type
				' names from this assembly can be resolved.
				Dim resolver As JsonReaderTypeResolver = MyBase.DefaultJsonReaderTypeResolver
				resolver.ReadFromAssembly(Assembly.GetExecutingAssembly)
				Return resolver
			End Get
		End Property

#End Region ' Properties

#Region "Methods"

		Public Overrides Function CanRead(ByVal objectType As Type) As Boolean
			Return GetType(AdvancedConfigurableResource).IsAssignableFrom(objectType)
		End Function

		Protected Overrides Sub BeginReadFromJToken(ByVal rootNode As JToken)
			' BeginUpdate runs after the base has prepared the read, so ObjectToRead is expected
			' to be set at that point.
			MyBase.BeginReadFromJToken(rootNode)
			ObjectToRead.BeginUpdate()
		End Sub

		Protected Overrides Sub EndReadFromJToken(ByVal rootNode As JToken)
			' EndUpdate and Save run in reverse order of setup: the update closes and the resource
			' is saved before the base's own end-of-read step.
			ObjectToRead.EndUpdate()
			ObjectToRead.Save()
			MyBase.EndReadFromJToken(rootNode)
		End Sub

		Protected Overrides Sub ReadVirtualPropertiesFromJObject(ByVal rootNode As JContainer)
			MyBase.ReadVirtualPropertiesFromJObject(rootNode)

			' The format is read after all base virtual properties, and the returned flag is
			' ignored here.
			TryReadFormatFromJContainer(rootNode)
		End Sub

		''' <summary>
		''' Returns False without reading when ShouldReadFormat refuses, which by default happens
		''' when the resource already has a format.
		''' </summary>
		Protected Overridable Function TryReadFormatFromJContainer(ByVal rootNode As JContainer) As Boolean
			If (Not ShouldReadFormat) Then
				Return False
			End If
			ReadFormatFromJContainer(rootNode)
			Return True
		End Function

		''' <summary>
		''' Empty hook; subclasses parse the JSON and call one of the ReadFormatFrom helpers below.
		''' </summary>
		Protected Overridable Sub ReadFormatFromJContainer(ByVal rootNode As JContainer)
		End Sub

		Protected Overridable Sub ReadFormatFromObjectUnit(ByVal objectUnit As EngineeringUnits)
			Dim objectFormat As PortFormat = Nothing
			' NoUnits leaves objectFormat as Nothing, so the resource ends with no format rather
			' than a units format.
			If objectUnit <> EngineeringUnits.NoUnits Then
				objectFormat = New EngineeringUnitsFormat(objectUnit)
			End If

			ObjectToRead.ResourceFormat = objectFormat
		End Sub

		Protected Overridable Sub ReadFormatFromTrueAndFalseTexts(ByVal trueAndFalseTexts As Dictionary(Of Boolean, String))
			' Both the True and the False entry are required; a null dictionary or a missing key
			' clears the format instead.
			If (Not trueAndFalseTexts Is Nothing AndAlso
				trueAndFalseTexts.ContainsKey(True) AndAlso
				trueAndFalseTexts.ContainsKey(False)) Then
				ObjectToRead.ResourceFormat = New BooleanFormat(trueAndFalseTexts(True), trueAndFalseTexts(False))
				Return
			End If

			ObjectToRead.ResourceFormat = Nothing
		End Sub

		Protected Overridable Sub ReadFormatFromStateTexts(ByVal stateTexts As Dictionary(Of Integer, String))
			' Each dictionary entry becomes a lookup by member number, and the key is converted to
			' Double; for example {0: "Off", 1: "On"} gives two lookups, 0 to "Off" and 1 to "On".
			Dim enumMemberLookups As New List(Of EnumMemberLookupInfo)

			Try
				If Not stateTexts Is Nothing Then
					For Each state In stateTexts
						enumMemberLookups.Add(New EnumMemberLookupInfo() With {
						.LookupMethod = EnumLookupMethod.ByMemberNumber,
						.NumericValue = CDbl(state.Key),
						.TextValue = state.Value
				   })
					Next
				End If

				If enumMemberLookups.Count = 0 Then
					ObjectToRead.ResourceFormat = Nothing
					Return
				End If

				' Use default states if relevant
				If enumMemberLookups.Count = 2 AndAlso
					String.Equals(enumMemberLookups(0).TextValue, "Inactive") AndAlso
					String.Equals(enumMemberLookups(1).TextValue, "Active") Then
					ObjectToRead.ResourceFormat = Nothing
					Return
				End If

				' If the object already has the same format, simply use it
				If (Not ObjectToRead.ResourceFormat Is Nothing) Then
					' The comparison is positional and in the order the dictionary yielded its
					' entries, so the same texts in a different order count as different and fall
					' through to the lookup below.
					Dim nStates As List(Of String) = Common.EnumStatesHelper.GetStatesFromFormat(ObjectToRead.ResourceFormat, ObjectToRead.Project)
					If (nStates.Count() = enumMemberLookups.Count()) Then
						Dim statesAreSame = True
						For i As Integer = 0 To nStates.Count() - 1
							If (Not String.Equals(nStates(i), enumMemberLookups(i).TextValue)) Then
								statesAreSame = False
							End If
						Next
						If (statesAreSame) Then
							Return
						End If
					End If
				End If

				' verify if the enumeration is known
				Dim knownEnumeration As Enumeration = EnumerationHelper.GetEnumeration(ObjectToRead.Project, EnumerationManagerLookupKeys, enumMemberLookups, True)
				' If no matching enumeration is found, a new one is created with a generated name
				' and key, filled with one fixed-value member per lookup, and added to the
				' project's custom enumerations.
				If (knownEnumeration Is Nothing) Then
					knownEnumeration = New Enumeration()
					knownEnumeration.Name = ObjectToRead.Project.CustomEnumerations.GenerateEnumerationName()
					knownEnumeration.Key = ObjectToRead.Project.CustomEnumerations.GenerateEnumerationKey()

					For Each lookup In enumMemberLookups
						knownEnumeration.Members.Add(New FixedValueEnumerationMember(lookup.TextValue, lookup.NumericValue.Value))
					Next

					ObjectToRead.Project.CustomEnumerations.Enumerations.Add(knownEnumeration)
				End If

				' The format refers to the enumeration by manager key and key, not by object.
				ObjectToRead.ResourceFormat = New EnumFormat(knownEnumeration.ManagerKey, knownEnumeration.Key)
			Catch ex As Exception
				' Any exception during the lookup or creation leaves the resource with no format
				' instead of propagating.
				ObjectToRead.ResourceFormat = Nothing
			End Try
		End Sub

		Protected Overridable Function ShouldReadFormat() As Boolean
			' An already-set format is kept, which also blocks TryReadFormatFromJContainer.
			Return ObjectToRead.ResourceFormat Is Nothing
		End Function

#End Region ' Methods

	End Class
End Namespace
