Imports System.Collections.Generic
Imports System.Text
Imports Braretix.Shared.Queries
Imports Braretix.Shared.Tools
Imports System.Collections

Namespace Properties
	''' <summary>
	''' Provide some basic services for property query manipulation.
	''' </summary>
	Public Class ObjectPropertyQueryHelper
		''' <summary>
		''' Builds the query for the specified target property owned by a property container.
		''' </summary>
		''' <param name="dataSource">The property container related to the building of the query.</param>
		''' <param name="targetProp">The property to build the query for.</param>
		''' <param name="options">The options to used for query building.</param>
		''' <returns>A string containing the query.</returns>
		Public Shared Function BuildPropertyQuery(dataSource As IObjectPropertyContainer, targetProp As ObjectProperty, options As QueryBuildingOptions) As String
			' The ownership check runs first, so the owner chain below is collected only for a
			' property under dataSource.
			If Not targetProp.IsOwnedUnder(dataSource) Then
				Throw New ArgumentException(String.Format("{0} cannot build query for a property that it doesn't owns: {1}", dataSource.[GetType]().FullName, targetProp.Name), "targetProp")
			End If

			' The owner chain is reversed and the target is appended last. The path is then
			' written from the dataSource side down to targetProp.
			Dim elements As New List(Of Object)(targetProp.OwnersUpTo(dataSource))
			elements.Reverse()
			elements.Add(targetProp)

			Dim builder As New StringBuilder()
			Dim writer As New QueryWriter(builder)
			Dim referenceNode As IList = Nothing
			' The first true case wins. A property writes its name and remembers its value when
			' that value is an IList. The next non-property element is written as an indexer into
			' that list. Any other element is skipped.
			For Each element As Object In elements
				Select Case True

					Case TypeOf element Is ObjectProperty
						Dim prop As ObjectProperty = DirectCast(element, ObjectProperty)
						Dim identifierInfo As New QueryIdentifierInfo(prop.Name, QueryRepresentation.Strong)
						writer.WriteElement(identifierInfo)

						' A non-list value resets this to Nothing, so a following element is not
						' treated as a list item.
						referenceNode = TryCast(prop.Value, IList)

					Case referenceNode IsNot Nothing
						' The property is an indexable object.
						Dim objInContainer As IObjectPropertyContainer = TryCast(element, IObjectPropertyContainer)
						' Weak mode writes the item's name when the item is a container and the list
						' supports name lookup. Otherwise
						' the item's position is written; the third item gives "2". An item not
						' found in the list gives "-1".
						If options.RepresentationMode = QueryRepresentation.Weak AndAlso objInContainer IsNot Nothing AndAlso IsNameIndexable(referenceNode) Then
							Dim identIdentifierInfo As New QueryIdentifierInfo(objInContainer.Name, QueryRepresentation.Weak)
							writer.WriteIndexer(identIdentifierInfo)
						Else
							Dim indexIdentifierInfo As New QueryIdentifierInfo(referenceNode.IndexOf(element).ToString(), QueryRepresentation.Strong)
							writer.WriteIndexer(indexIdentifierInfo)
						End If

				End Select
			Next

			Return builder.ToString()
		End Function

		''' <summary>
		''' Gets the query for each of a set of property owned by a property container.
		''' </summary>
		''' <param name="dataSource">The property container to build query from.</param>
		''' <param name="targetProperties">The properties to get the query for.</param>
		''' <returns>A list containing the built query</returns>
		Public Shared Function BuildPropertyQueries(dataSource As IObjectPropertyContainer, targetProperties As List(Of ObjectProperty), options As QueryBuildingOptions) As List(Of String)
			Dim queries As New List(Of String)()
			' A Nothing list yields an empty result. One failing property aborts the whole batch.
			If targetProperties IsNot Nothing Then
				For Each prop As ObjectProperty In targetProperties
					queries.Add(BuildPropertyQuery(dataSource, prop, options))
				Next
			End If
			Return queries
		End Function

		''' <summary>
		''' Tries to resolve a property from its query.
		''' </summary>
		''' <param name="container">The property container that should solve the query.</param>
		''' <param name="query">The property path to resolve.</param>
		''' <returns>The resolved <see cref="ObjectProperty"/>, or <c>null</c> if it didn't succeed.</returns>
		Public Shared Function TryResolvePropertyFromQuery(container As IObjectPropertyContainer, query As String) As ObjectProperty
			' Every exception is swallowed, including a malformed query or a missing property, so
			' callers only see Nothing.
			Try
				Return ResolvePropertyFromQuery(container, query)

			Catch ex As Exception
			End Try

			Return Nothing
		End Function

		''' <summary>
		''' Resolves a property from its query.
		''' </summary>
		''' <param name="container">The property container that should solve the query.</param>
		''' <param name="query">The property path to resolve.</param>
		''' <returns>The resolved <see cref="ObjectProperty"/>.</returns>
		Public Shared Function ResolvePropertyFromQuery(container As IObjectPropertyContainer, query As String) As ObjectProperty
			Dim reader As New QueryReader(query)
			Dim elementInfo As IQueryElementInfo = reader.ReadElement()
			' A query with no readable first element is rejected before any lookup.
			If elementInfo Is Nothing Then
				Throw New InvalidQueryException(String.Format("Invalid query form: {0}", query))
			End If

			Dim executer As IObjectPropertyContainer = container
			' Each element is resolved against the result of the one before it.
			While elementInfo IsNot Nothing
				executer = ResolvePropertyFromQueryElement(executer, elementInfo)
				elementInfo = reader.ReadElement()
			End While

			' The last element must resolve to an ObjectProperty. A query ending in an indexer
			' yields a list item, and this cast fails on it.
			Return DirectCast(executer, ObjectProperty)
		End Function

#Region "Implementation methods"

		Private Shared Function IsNameIndexable(list As IList) As Boolean
			Dim listType As Type = ReflectionTools.TryGetGenericConstructedTypeOf(list.[GetType](), GetType(IList(Of )))
			Return listType IsNot Nothing AndAlso ReflectionTools.IsTypeOf(listType.GetGenericArguments()(0), GetType(IObjectPropertyContainer))
		End Function

		Private Shared Function ResolvePropertyFromQueryElement(container As IObjectPropertyContainer, queryElement As IQueryElementInfo) As IObjectPropertyContainer
			Dim prop As ObjectProperty = ResolvePropertyFromName(container, queryElement.Name)
			' For an indexed element, the named property is resolved first and then its list
			' entry.
			If TypeOf queryElement Is IQueryIndexedElementInfo Then
				Return ResolvePropertyListElement(prop, DirectCast(queryElement, IQueryIndexedElementInfo).Index)
			Else
				Return prop
			End If
		End Function

		Private Shared Function ResolvePropertyFromName(container As IObjectPropertyContainer, propName As QueryIdentifierInfo) As ObjectProperty
			Dim prop As ObjectProperty = container.Properties(propName.Value)
			If prop Is Nothing Then
				' A name with no matching property raises ObjectNotFoundException, which names the
				' container type.
				Throw New ObjectNotFoundException(String.Format("Failed to resolve '{0}' property from {1}", propName.Value, container.[GetType]().FullName))
			End If
			Return prop
		End Function

		Private Shared Function ResolvePropertyListElement(prop As ObjectProperty, index As QueryIdentifierInfo) As IObjectPropertyContainer
			Select Case index.RepresentationMode
				Case QueryRepresentation.Strong
					' CInt rounds a fractional text, so "2.5" gives 2. Non-numeric text throws.
					Return ResolvePropertyListElementFromIndex(prop, CInt(index.Value))

				Case QueryRepresentation.Weak
					Return ResolvePropertyListElementFromName(prop, index.Value)

				Case Else
					Throw New InvalidOperationException(String.Format("Unsuported QueryRepresentation of {0}", index.RepresentationMode.ToString()))
			End Select
		End Function

		Private Shared Function ResolvePropertyListElementFromIndex(prop As ObjectProperty, index As Int32) As IObjectPropertyContainer
			Dim list As IList = TryCast(prop.Value, IList)
			If list Is Nothing Then
				' A value that is Nothing or not an IList cannot be indexed.
				Throw New InvalidOperationException(String.Format("Cannot resolve index from non indexable property {0}.{1}", prop.Owner.[GetType]().FullName, prop.Name))
			End If

			' An out-of-range index or an item that is not a container is turned into the
			' exception below, which carries the index.
			Try
				Return CType(list(index), IObjectPropertyContainer)

			Catch ex As Exception
			End Try

			Throw New InvalidOperationException(String.Format("Failed to resolve index {0} of property {1}.{2}", index, prop.Owner.[GetType]().FullName, prop.Name))
		End Function

		Private Shared Function ResolvePropertyListElementFromName(prop As ObjectProperty, elementName As String) As IObjectPropertyContainer
			Dim list As IList = Nothing
			' Name lookup needs a value that implements IList(Of T), with T an
			' IObjectPropertyContainer type, and also the non-generic IList.
			Dim listType As Type = ReflectionTools.TryGetGenericConstructedTypeOf(prop.Value.[GetType](), GetType(IList(Of )))
			If listType IsNot Nothing AndAlso ReflectionTools.IsTypeOf(listType.GetGenericArguments()(0), GetType(IObjectPropertyContainer)) Then
				list = TryCast(prop.Value, IList)
			End If

			If list Is Nothing Then
				Throw New InvalidOperationException(String.Format("Cannot resolve element from non name indexable property {0}.{1}", prop.Owner.[GetType]().FullName, prop.Name))
			End If

			Try
				Dim element As Object = Nothing
				' The comparison ignores case under the invariant culture. The first match wins,
				' so of two items with the same name, the earlier one is returned.
				For Each loopElement As Object In list
					If String.Equals((DirectCast(loopElement, IObjectPropertyContainer)).Name, elementName, StringComparison.InvariantCultureIgnoreCase) Then
						element = loopElement
						Exit For
					End If
				Next

				' When no item matches, control falls through to the exception below.
				If element IsNot Nothing Then
					Return CType(element, IObjectPropertyContainer)
				End If

			Catch ex As Exception
			End Try

			Throw New InvalidOperationException(String.Format("Failed to resolve element '{0}' of property {1}.{2}", elementName, prop.Owner.[GetType]().FullName, prop.Name))
		End Function

#End Region
	End Class
End Namespace
