Imports System.Text.RegularExpressions


Namespace Properties

	''' <summary>
	''' Represents a collection of alias for given object type properties.
	''' </summary>
	Public Class ObjectTypePropertyNameAliasCollection
		Inherits Dictionary(Of Type, List(Of ObjectPropertyNameAlias))

#Region "Constructor"

		''' <summary>
		''' Initializes a new instance of the ObjectTypePropertyNameAliasCollection class.
		''' </summary>
		Public Sub New()
		End Sub

#End Region

#Region "Methods"

		''' <summary>
		''' Adds an object type -> alias mapping.
		''' </summary>
		Public Sub AddObjectTypePropertyNameAlias(objectType As Type, propertyQuery As String, propertyNameAlias As String)
			' PropertyQuery is compared as plain text, ignoring case, so re-adding the same query
			' replaces its alias. Two queries that differ in text stay as separate entries, even
			' when they match the same names.
			If Me.ContainsKey(objectType) Then
				For Each objTypePropNameAlias As ObjectPropertyNameAlias In Me(objectType)
					If String.Equals(objTypePropNameAlias.PropertyQuery, propertyQuery, StringComparison.InvariantCultureIgnoreCase) Then
						' Leaving the loop right after removal means the enumerator is never
						' advanced over the changed list. The new alias is then appended at the
						' end.
						Me(objectType).Remove(objTypePropNameAlias)
						Exit For
					End If
				Next
			Else
				Me.Add(objectType, New List(Of ObjectPropertyNameAlias))
			End If
			Me(objectType).Add(New ObjectPropertyNameAlias(propertyQuery, propertyNameAlias))
		End Sub

		''' <summary>
		''' Removes an object type -> alias mapping.
		''' </summary>
		Public Sub RemoveObjectTypePropertyNameAlias(objectType As Type, propertyQuery As String)
			If Me.ContainsKey(objectType) Then
				For Each objTypePropNameAlias As ObjectPropertyNameAlias In Me(objectType)
					If String.Equals(objTypePropNameAlias.PropertyQuery, propertyQuery, StringComparison.InvariantCultureIgnoreCase) Then
						Me(objectType).Remove(objTypePropNameAlias)
						Return
					End If
				Next
			End If
		End Sub

		''' <summary>
		''' Gets the object property name alias of the given object type and property.
		''' </summary>
		''' <returns>The alias if found, nothing if not.</returns>
		Public Function GetObjectPropertyNameAlias(objectType As Type, propertyQuery As String) As ObjectPropertyNameAlias
			' An invalid pattern, a null query or a null type throws inside the block, and the
			' call then returns Nothing.
			Try
				Dim mostAccurateMatch As ObjectPropertyNameAlias = Nothing

				If Me.ContainsKey(objectType) Then
					For Each objTypePropNameAlias As ObjectPropertyNameAlias In Me(objectType)
						' PropertyQuery is used as a regular expression. The first alias in list
						' order whose pattern matches wins, not the longest or closest one.
						If Regex.IsMatch(propertyQuery, objTypePropNameAlias.PropertyQuery, RegexOptions.IgnoreCase) Then
							mostAccurateMatch = objTypePropNameAlias
							Exit For
						End If
					Next
				End If

				Return mostAccurateMatch
			Catch ex As Exception
				Return Nothing
			End Try
		End Function

#End Region

	End Class

End Namespace
