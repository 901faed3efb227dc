' Reads JSON into a single ObjectProperty. GetNodeForReading first locates the matching JProperty,
' using path attributes from the property or from its owner's type. The value is then routed one
' of four ways: to the object-level helper for property containers, recursively into child
' properties, into a rebuilt list collection, or converted as a scalar into the property's value
' type. Collections are read either from JSON arrays or from JSON objects keyed by element key,
' zero-based index or one-based position. Each element is created through reader type matching
' before being filled. All attribute lookups go through one resolver that is shared via the tree's
' service registry.
Imports System.Globalization
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports Braretix.Shared.Tools

Imports Nest = Braretix.Shared.ObjectRead.Json


Namespace Properties
    Public Class ObjectPropertyJsonReader
        Inherits Nest.GenericJsonReader(Of ObjectProperty)

        ''' <summary>
        ''' Cached on first access of AttributeResolver and never reset afterwards.
        ''' </summary>
        Private m_AttributeResolver As JsonAttributeResolver


        Public Sub New()

        End Sub


        ''' <summary>
        ''' Prefers a resolver already registered on the Tree, and registers a new one there when
        ''' none exists, so later readers in the same tree reuse it. Without a Tree, it uses a
        ''' private instance. Once cached, that instance is returned even if Tree changes later.
        ''' </summary>
        Public ReadOnly Property AttributeResolver As JsonAttributeResolver
            Get
                If m_AttributeResolver Is Nothing Then

                    If (Tree IsNot Nothing) Then
                        m_AttributeResolver = Tree.GetService(Of JsonAttributeResolver)
                        If m_AttributeResolver Is Nothing Then
                            m_AttributeResolver = New JsonAttributeResolver()
                            Tree.RegisterService(m_AttributeResolver)
                        End If
                    Else
                        m_AttributeResolver = New JsonAttributeResolver()
                    End If

                End If

                Return (m_AttributeResolver)
            End Get
        End Property


        ''' <summary>
        ''' Branch order matters: a property container value goes to the object helper even if the
        ''' property also has children, and the IList check only applies when there are no children.
        ''' When no JProperty matches, nothing is read and the current value is kept;
        ''' inContainerNode is not consulted.
        ''' </summary>
        Protected Overrides Sub InternalReadFromJToken(node As JToken, inContainerNode As Boolean)
            Dim prop = GetNodeForReading(node)
            If (prop IsNot Nothing) Then
                If (TypeOf ObjectToRead.Value Is IObjectPropertyContainer) Then
                    ObjectJsonHelper.ReadFromJToken(ObjectToRead.Value, prop.Value, False, ReaderResolver)
                ElseIf (ObjectToRead.HasChildren) Then
                    ReadChildProperties(prop.Value)
                ElseIf (TypeOf (ObjectToRead.Value) Is IList) Then
                    ReadCollection(prop.Value)
                Else
                    SetValueFromJToken(prop.Value)
                End If
            End If
        End Sub

        Public Function GetNodeForReading(node As JToken) As JProperty
            Dim pathAttrib As JsonPropertyPathAttribute = Me.AttributeResolver.GetPropertyAttribute(Of JsonPropertyPathAttribute)(ObjectToRead)
            ' The owner type's default path applies only when the property has no path attribute
            ' of its own. It moves the search root instead of prefixing the name; if that path is
            ' absent, node becomes Nothing and the final lookup yields Nothing.
            If ((pathAttrib Is Nothing) AndAlso (ObjectToRead.Owner IsNot Nothing)) Then
                Dim typePathAttrib = Me.AttributeResolver.GetTypeAttribute(Of DefaultJsonPropertyPathAttribute)(ObjectToRead.Owner.GetType())
                If ((typePathAttrib IsNot Nothing) AndAlso (Not String.IsNullOrEmpty(typePathAttrib.Path))) Then
                    node = node.SelectToken(typePathAttrib.Path.Replace("\", "."))
                End If
            End If

            'Build the full path to the current object's JSON node
            Dim jsonPropName As String = Me.AttributeResolver.GetJsonPropertyName(ObjectToRead)
            If (pathAttrib IsNot Nothing) Then
                ' Backslash separators become dots for SelectToken. For example, path
                ' "Settings\Display" with name "Width" gives "Settings.Display.Width", and an
                ' empty name gives just "Settings.Display".
                jsonPropName = pathAttrib.Path.Replace("\", ".") & If(String.IsNullOrEmpty(jsonPropName), "", "." & jsonPropName)
            End If

            ' SelectToken returns the value token, and its Parent is the JProperty wrapping it. A
            ' match whose parent is not a JProperty, such as an array item or the root, gives
            ' Nothing.
            Return (TryCast(node?.SelectToken(jsonPropName)?.Parent, JProperty))
        End Function


        Private Sub ReadChildProperties(node As JProperty)
            'Inspect children object
            For Each subProp As ObjectProperty In ObjectToRead.Properties
                ' Only subproperties that are both browsable and visible are read; the others keep
                ' their current values. Every child receives the parent's JProperty as its node.
                If ((Me.AttributeResolver.IsPropertyBrowsable(subProp)) AndAlso (Me.AttributeResolver.IsPropertyVisible(subProp))) Then
                    ObjectPropertyJsonHelper.ReadFromJToken(subProp, node, False, ReaderResolver)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Without a representation attribute the collection is read as an array. The node is
        ''' narrowed to JArray or JObject when passed on, so a JSON shape that does not match the
        ''' representation throws an InvalidCastException there.
        ''' </summary>
        Private Sub ReadCollection(node As JContainer)
            'Identify the collection's JSON representation type
            Dim propCollectionRepresentation As JsonCollectionRepresentation = Me.AttributeResolver.GetPropertyJsonCollectionRepresentation(ObjectToRead, JsonCollectionRepresentation.AsArray)

            Select Case propCollectionRepresentation
                Case JsonCollectionRepresentation.AsArray
                    ReadCollectionAsArray(node)
                Case JsonCollectionRepresentation.AsKeyMap
                    ReadCollectionAsMap(node, CollectionJsonMapType.Key)
                Case JsonCollectionRepresentation.AsIndexMap
                    ReadCollectionAsMap(node, CollectionJsonMapType.Index)
                Case JsonCollectionRepresentation.AsPositionMap
                    ReadCollectionAsMap(node, CollectionJsonMapType.Position)
            End Select

            'Save to ensure AutoSave is honored
            ObjectToRead.Save()
        End Sub

        ''' <summary>
        ''' Replaces the list contents entirely: it is cleared first, then receives one new element
        ''' per array item, in JSON order.
        ''' </summary>
        Private Sub ReadCollectionAsArray(node As JArray)
            DirectCast(ObjectToRead.Value, IList).Clear()

            For Each element As JToken In node
                DirectCast(ObjectToRead.Value, IList).Add(ReadCollectionElement(element))
            Next
        End Sub

        Private Sub ReadCollectionAsMap(node As JObject, mapType As CollectionJsonMapType)
            Dim collection As IList = ObjectToRead.Value
            Dim elementKeyProvider As Collections.ICollectionElementKeyProvider = TryCast(ObjectToRead.Owner, Collections.ICollectionElementKeyProvider)
            Dim keyedCollection As Collections.IKeyedCollection = TryCast(ObjectToRead.Value, Collections.IKeyedCollection)
            Dim canProvideKeys As Boolean = ((elementKeyProvider IsNot Nothing) AndAlso (elementKeyProvider.CanProvideElementKey(collection)))
            Dim isKeyedCollection As Boolean = (keyedCollection IsNot Nothing)
            Dim elementKeyedIndexMap As Dictionary(Of String, Tuple(Of Object, Integer))

            ' Key maps need either the collection itself to supply keys or an owner acting as key
            ' provider; index and position maps need neither.
            If ((mapType = CollectionJsonMapType.Key) AndAlso (Not isKeyedCollection) AndAlso (Not canProvideKeys)) Then
                Throw New InvalidOperationException("Cannot apply element keys to a non key based collection")
            End If

            'Serve a temp map for the "key" to "element"
            'This is helpful for key keeping in key based collections
            elementKeyedIndexMap = New Dictionary(Of String, Tuple(Of Object, Integer))

            ' Records each existing element's key and old index before the list is cleared, so the
            ' JSON entries can be ordered to follow the old order. Keys are lowercased, so
            ' matching is case-insensitive; when two elements share a key, the later index wins.
            For elementIndex As Integer = 0 To (collection.Count - 1)
                Dim element = collection(elementIndex)
                Dim elementKey As String

                'Resolve the element's key
                Select Case mapType
                    Case CollectionJsonMapType.Key
                        If (isKeyedCollection) Then
                            elementKey = keyedCollection.GetElementKey(element)
                        Else
                            elementKey = elementKeyProvider.GetElementKey(collection, element)
                        End If
                    Case CollectionJsonMapType.Index
                        ' Index keys are zero-based and position keys one-based, so the third
                        ' element is keyed "2" as an index and "3" as a position. The Integer
                        ' converts implicitly to String.
                        elementKey = elementIndex
                    Case CollectionJsonMapType.Position
                        elementKey = (elementIndex + 1)
                    Case Else
                        Throw New InvalidOperationException($"Unhandled CollectionJsonMapType of '{mapType}'")
                End Select

                'Save the map info: Element, index
                'Force lower cases
                elementKeyedIndexMap(elementKey.ToLower()) = New Tuple(Of Object, Integer)(element, elementIndex)
            Next

            'Prepare for sorting
            collection.Clear()

            'Read from the JSON map while proritizing the found elements in order to keep the original order matching as best as possible...
            Dim sortedElements As List(Of JProperty) = (From p In node.Properties()
                                                        Where (Not p.Name.StartsWith("$")) ' Avoid $type and any other embeded type info
                                                        Select p).ToList()

            'Use inline class to access local parameters
            sortedElements.Sort(Function(node1, node2)

                                    ' For key maps, entries whose key matched an existing element
                                    ' sort by that element's old index. Example: old order a,b
                                    ' with JSON keys c,B,a sorts to a,B,c.
                                    Select Case mapType
                                        Case CollectionJsonMapType.Key
                                            Dim element1Data As Tuple(Of Object, Integer) = Nothing
                                            Dim element2Data As Tuple(Of Object, Integer) = Nothing

                                            'Prioritize elements that don't appear in the original collection
                                            If (Not elementKeyedIndexMap.TryGetValue(node1.Name.ToLower(), element1Data)) Then
                                                ' Unmatched keys get Integer.MaxValue so they land
                                                ' after every matched one; their relative order is
                                                ' not guaranteed because List.Sort is not stable.
                                                element1Data = New Tuple(Of Object, Integer)(Nothing, Integer.MaxValue)
                                            End If
                                            If (Not elementKeyedIndexMap.TryGetValue(node2.Name.ToLower(), element2Data)) Then
                                                element2Data = New Tuple(Of Object, Integer)(Nothing, Integer.MaxValue)
                                            End If

                                            Return (Comparer.Default.Compare(element1Data.Item2, element2Data.Item2))

                                        Case CollectionJsonMapType.Index, CollectionJsonMapType.Position
                                            Try
                                                ' Sorting is numeric on the property name, so "10"
                                                ' follows "9" rather than "1", and gaps in the
                                                ' numbers simply close up. A non-numeric name makes
                                                ' CInt throw, which is rethrown as an
                                                ' InvalidOperationException.
                                                Return (Comparer.Default.Compare(CInt(node1.Name), CInt(node2.Name)))
                                            Catch ex As Exception
                                                Dim mapName As String = If(mapType = CollectionJsonMapType.Index, "index", "position")
                                                Throw New InvalidOperationException($"Failed to identify element's {mapName} from map key")
                                            End Try
                                    End Select

                                End Function)

            'Rebuild the collection
            For Each elementNode In sortedElements
                ' Each JSON entry becomes a freshly created element; the previous element objects
                ' recorded in the map are only used for ordering, never reused.
                Dim element = ReadCollectionElement(elementNode.Value)
                Select Case mapType
                    Case CollectionJsonMapType.Key
                        If (isKeyedCollection) Then
                            ' Keyed collections receive the JSON property name as the element's
                            ' key, while lists keyed by the owner's provider get a plain Add in
                            ' sorted order.
                            keyedCollection.AddElement(elementNode.Name, element)
                        Else
                            collection.Add(element)
                        End If
                    Case CollectionJsonMapType.Index, CollectionJsonMapType.Position
                        collection.Add(element)
                    Case Else
                        Throw New ArgumentException($"Unsupported collection map type of {mapType}")
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Returns the new element, filled from JSON when it is a property container; converted
        ''' scalars come back already set. If creation produced Nothing, Nothing is returned and
        ''' added to the list.
        ''' </summary>
        Private Function ReadCollectionElement(elementNode As JToken) As Object
            'Create the collection element
            Dim element As Object = Nothing
            If (CreateObjectFromElement(elementNode, element)) Then
                If (TypeOf (element) Is IObjectPropertyContainer) Then
                    ObjectJsonHelper.ReadFromJToken(element, elementNode, ReaderResolver)
                End If
            End If

            Return (element)
        End Function

        Private Function CreateObjectFromElement(elementNode As JToken, ByRef element As Object) As Boolean
            'Create the child element object
            Dim elementType As Type = ReflectionTools.TryGetGenericConstructedTypeOf(ObjectToRead.Value.GetType(), GetType(IList(Of )))
            If (elementType Is Nothing) Then
                Throw New Exception("Can't determine generic collection type")
            End If

            'Identify the collection's element base type
            elementType = (elementType.GetGenericArguments())(0)
            If (elementType Is Nothing) Then
                Throw New Exception("Can't determine collection element type")
            End If

            'Identify the element type to be used
            Dim elementReaderTypeMatches As List(Of Nest.JsonReaderTypeMatch) = JsonReaderTypeResolver.GetReadersCollectionElementType(elementType, DefaultJsonReaderTypeResolver)
            ' With exactly one candidate, that type is used directly. With several, the first one
            ' whose reader accepts the JSON content wins, and if none does, T itself remains.
            If (elementReaderTypeMatches.Count = 1) Then
                'One possibly type, just use that one
                elementType = elementReaderTypeMatches(0).ObjectType
            Else
                'Trying to resolve a type based on JSON content
                For Each readerTypeMatch In elementReaderTypeMatches
                    If (Nest.ObjectJsonReader.CanReadFromJObject(readerTypeMatch.ReaderType, elementNode)) Then
                        elementType = readerTypeMatch.ObjectType
                        Exit For
                    End If
                Next
            End If

            ' Convertible types are converted from the JValue using invariant culture. Any other
            ' type is created with its parameterless constructor and filled afterwards by
            ' ReadCollectionElement.
            If ((GetType(IConvertible)).IsAssignableFrom(elementType) AndAlso (TypeOf (elementNode) Is JValue)) Then
                element = Convert.ChangeType(DirectCast(elementNode, JValue).Value, elementType, CultureInfo.InvariantCulture)
            Else
                element = Activator.CreateInstance(elementType)
            End If

            Return (element IsNot Nothing)
        End Function

        Protected Overridable Sub SetValueFromJToken(value As JToken)
            SetPropertyValueFromJToken(ObjectToRead, value, Me.AttributeResolver)
        End Sub

        Public Shared Sub SetPropertyValueFromJToken(prop As ObjectProperty, value As JToken, attributeResolver As JsonAttributeResolver)
            ' Tokens that are not a JValue, such as objects and arrays, are passed on as their
            ' JSON text.
            Dim propValue As Object = If(TypeOf value Is JValue, DirectCast(value, JValue).Value, value.ToString())
            If (prop.ValueType.IsEnum) Then

                'Resolve the native representation of that enum value
                'Ex "Type1" --> 0x1
                Dim enumValueName = propValue.ToString()
                ' The JSON name is mapped back to the enum member name before a case-insensitive
                ' Enum.Parse.
                enumValueName = attributeResolver.GetJsonPropertyEnumMemberRepresentationMap(prop).GetNativeRepresentation(enumValueName)

                'Parse the value in the enumeration
                prop.FastSetValue(System.Enum.Parse(prop.ValueType, enumValueName, True))

            ElseIf ((GetType(IConvertible)).IsAssignableFrom(prop.ValueType)) Then

                If (prop.HasAttribute(Of NumericRepresentationAttribute)()) Then
                    'Specific numeric representation requested
                    Select Case prop.GetAttribute(Of NumericRepresentationAttribute).Representation
                        Case NumericRepresentation.Binary
                            ' Binary and hexadecimal strings are parsed as Int64 first, for
                            ' example "1010" becomes 10 and "FF" becomes 255. The result is then
                            ' converted to the property type, which throws an OverflowException if
                            ' it does not fit.
                            prop.FastSetValue(Convert.ChangeType(Convert.ToInt64(propValue, 2), prop.ValueType))
                        Case NumericRepresentation.Hexadecimal
                            prop.FastSetValue(Convert.ChangeType(Convert.ToInt64(propValue, 16), prop.ValueType))
                        Case Else
                            prop.FastSetValue(Convert.ChangeType(propValue, prop.ValueType, CultureInfo.InvariantCulture))
                    End Select
                Else
                    prop.FastSetValue(Convert.ChangeType(propValue, prop.ValueType, CultureInfo.InvariantCulture))
                End If

            Else
                ' Types that are not convertible receive the raw JValue content or JSON text
                ' unchanged.
                prop.FastSetValue(propValue)
            End If

            'Save
            prop.Save()
        End Sub

        ''' <summary>
        ''' Returns False without touching the property when the path is absent, because SelectToken
        ''' with errorWhenNoMatch set to False returns Nothing instead of throwing.
        ''' </summary>
        Public Shared Function TrySetPropertyValueFromJTokenPath(prop As ObjectProperty, token As JToken, path As String, attributeResolver As JsonAttributeResolver) As Boolean
            Dim propToken As JToken = token.SelectToken(path, False)
            If (propToken IsNot Nothing) Then
                SetPropertyValueFromJToken(prop, propToken, attributeResolver)
                Return (True)
            End If
            Return (False)
        End Function


        ''' <summary>
        ''' Selects how a JSON object's property names identify collection elements when a
        ''' collection is read as a map.
        ''' </summary>
        Private Enum CollectionJsonMapType
            Key
            Index
            Position
        End Enum

    End Class
End Namespace
