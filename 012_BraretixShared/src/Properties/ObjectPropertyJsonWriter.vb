' Writes one ObjectProperty into a Newtonsoft JSON tree. WriteToJToken first checks that there is
' an object to write, then runs InternalWriteToJToken inside InvokeWrite. That method finds or
' creates the target JProperty from the resolved path and name, then picks one of four shapes: a
' nested object for property containers, child properties, an array or map for lists, or a scalar
' produced by GetValue. Every decision about names, paths, visibility, collection layout and enum
' mappings goes through AttributeResolver, which is shared across a tree through the tree's
' service registry.
Imports System.Collections
Imports System.Globalization
Imports Braretix.Shared.ObjectWrite
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.ObjectWrite.Extensions
Imports Newtonsoft.Json.Linq
Imports Braretix.Shared.Json
Imports Braretix.Shared.Collections

Namespace Properties
   Public Class ObjectPropertyJsonWriter
      Inherits GenericJsonWriter(Of ObjectProperty)

#Region " Fields & props "

      Private m_AttributeResolver As JsonAttributeResolver

      Public ReadOnly Property AttributeResolver As JsonAttributeResolver
         Get
            ' Created on first read. With a tree, the resolver already registered there is reused,
            ' or a new one is registered, so all writers in that tree share one instance. Without
            ' a tree, this writer gets a private one. Later reads always return the cached
            ' instance.
            If Me.m_AttributeResolver Is Nothing Then
               Dim resolver As JsonAttributeResolver
               If Me.Tree IsNot Nothing Then
                  resolver = Me.Tree.GetService(Of JsonAttributeResolver)()
                  If resolver Is Nothing Then
                     'Nothing registered yet
                     resolver = New JsonAttributeResolver
                     Me.Tree.RegisterService(resolver)
                  End If
               Else
                  resolver = New JsonAttributeResolver
               End If

               Me.m_AttributeResolver = resolver
            End If

            Return Me.m_AttributeResolver
         End Get
      End Property

#End Region

#Region " Write "

      Public Function WriteToJToken(ByVal node As JToken) As JToken

         ' Precondition: ObjectToWrite must be set before writing, or InvalidOperationException is
         ' thrown.
         If Me.ObjectToWrite Is Nothing Then
            Throw New InvalidOperationException("Missing object to write from.")
         End If

         Dim parent As JContainer = Nothing
         ' InvokeWrite is given a Sub lambda, so the result is passed out through the captured
         ' local.
         Me.InvokeWrite(Sub() parent = Me.InternalWriteToJToken(node))

         Return parent

      End Function

      ''' <summary>
      ''' createContainerNode is ignored; the node from GetNodeForWriting is always the container.
      ''' </summary>
      Protected Overrides Function InternalWriteToJToken(ByVal node As JToken, ByVal createContainerNode As Boolean) As JToken
         Return Me.InternalWriteToJToken(node)
      End Function

      Protected Overridable Overloads Function InternalWriteToJToken(ByVal node As JToken) As JToken

         Dim parent As JContainer = Me.GetNodeForWriting(node)

         ' Precedence: a value that is an IObjectPropertyContainer is written as a whole object
         ' even if the property also has children or is a list. Children come next, then lists,
         ' and scalars last.
         If Me.ObjectToWrite.Value IsNot Nothing AndAlso TypeOf Me.ObjectToWrite.Value Is IObjectPropertyContainer Then
            'Always serialize complex types
            ObjectJsonHelper.WriteToJToken(Me.ObjectToWrite.Value, parent, False, Me.WriterResolver)
         Else

            If Me.ObjectToWrite.HasChildren Then
               'Write members
               Me.WriteChildProperties(parent)

            ElseIf TypeOf Me.ObjectToWrite.Value Is IList Then
               'Write values into an array
               Me.WriteCollection(parent)

            Else

               ' The scalar case relies on the container being a JProperty and replaces its value
               ' with the result of GetValue.
               Dim prop As JProperty = parent
               prop.Value = New JValue(GetValue())

            End If

         End If

         Return parent

      End Function

      Private Function GetNodeForWriting(ByVal node As JToken) As JContainer
         Return JsonTools.CreatePropertyFromPath(node, Me.GetPropertyNameForWriting())
      End Function

      ''' <summary>
      ''' Joins a non-empty path and the name with a backslash, e.g. path "Settings\Display" and
      ''' name "Width" give "Settings\Display\Width"; an empty or Nothing path yields just "Width".
      ''' </summary>
      Private Function GetPropertyNameForWriting() As String
         Dim path As String = Me.AttributeResolver.GetJsonPropertyPath(Me.ObjectToWrite)
         Dim name As String = Me.AttributeResolver.GetJsonPropertyName(Me.ObjectToWrite)

         If String.IsNullOrEmpty(path) Then
            Return name
         Else
            Return path & "\" & name
         End If

      End Function

      Private Sub WriteChildProperties(ByVal node As JContainer)

         ' A child is written only if it is both browsable and visible. Each child goes into the
         ' same node, so the children become siblings under this property.
         For Each c As ObjectProperty In Me.ObjectToWrite.Properties
            If Me.AttributeResolver.IsPropertyBrowsable(c) AndAlso Me.AttributeResolver.IsPropertyVisible(c) Then
               ObjectPropertyJsonHelper.WriteToJToken(c, node, Me.WriterResolver)
            End If
         Next

      End Sub

      Private Sub WriteCollection(ByVal node As JToken)

         ' Defaults to an array when no representation is declared; a representation outside the
         ' four cases writes nothing.
         Dim kind As JsonCollectionRepresentation = Me.AttributeResolver.GetPropertyJsonCollectionRepresentation(Me.ObjectToWrite, JsonCollectionRepresentation.AsArray)
         Select Case kind
            Case JsonCollectionRepresentation.AsArray
               Me.WriteCollectionAsArray(node)
            Case JsonCollectionRepresentation.AsKeyMap
               Me.WriteCollectionAsMap(node, CollectionJsonMapType.Key)
            Case JsonCollectionRepresentation.AsIndexMap
               Me.WriteCollectionAsMap(node, CollectionJsonMapType.Index)
            Case JsonCollectionRepresentation.AsPositionMap
               Me.WriteCollectionAsMap(node, CollectionJsonMapType.Position)
         End Select

      End Sub

      Private Sub WriteCollectionAsArray(ByVal node As JToken)

         Dim arr As New JArray

         ' Nothing elements are skipped, so the array can be shorter than the list. The array is
         ' attached only after it is filled.
         For Each element In DirectCast(Me.ObjectToWrite.Value, IList)
            Me.WriteCollectionElement(arr, element)
         Next

         Me.WriteObjectToNode(arr, node)

      End Sub

      Private Sub WriteCollectionAsMap(ByVal node As JToken, ByVal mapType As CollectionJsonMapType)

         Dim coll As IList = DirectCast(Me.ObjectToWrite.Value, IList)
         ' Keys come from the collection itself (IKeyedCollection) or from the property's owner
         ' acting as an ICollectionElementKeyProvider. A keyed collection wins when both are
         ' available.
         Dim keyProvider As ICollectionElementKeyProvider = TryCast(Me.ObjectToWrite.Owner, ICollectionElementKeyProvider)
         Dim keyed As IKeyedCollection = TryCast(Me.ObjectToWrite.Value, IKeyedCollection)

         Dim canProvideKey As Boolean = (keyProvider IsNot Nothing) AndAlso (keyProvider.CanProvideElementKey(coll))
         Dim isKeyed As Boolean = (keyed IsNot Nothing)

         ' Only key maps need a key source; index and position maps never throw here.
         If (mapType = CollectionJsonMapType.Key AndAlso isKeyed = False) AndAlso canProvideKey = False Then
            Throw New InvalidOperationException("Cannot retrieve element keys from an non key based collection")
         End If

         Dim map As New JObject
         ' Unlike the array case, the map is attached before it is filled.
         Me.WriteObjectToNode(map, node)

         For elementIndex As Integer = 0 To coll.Count - 1

            Dim element As Object = coll.Item(elementIndex)
            Dim key As String
            Dim prop As JProperty

            Select Case mapType
               Case CollectionJsonMapType.Key
                  If isKeyed Then
                     key = keyed.GetElementKey(element)
                  Else
                     key = keyProvider.GetElementKey(coll, element)
                  End If
               Case CollectionJsonMapType.Index
                  ' The integer is converted implicitly to a string key. The third element gets
                  ' "2" for Index and "3" for Position, which is one-based.
                  key = elementIndex
               Case CollectionJsonMapType.Position
                  key = elementIndex + 1
               Case Else
                  Throw New ArgumentException(String.Format("Unsupported collection map type of {0}", mapType))
            End Select

            ' JObject.Add throws on a duplicate property name, so element keys must be unique. For
            ' a Nothing element the key is still added, but nothing is written into it.
            prop = New JProperty(key)
            map.Add(prop)

            'Write the element
            Me.WriteCollectionElement(prop, coll.Item(elementIndex))

         Next

      End Sub

      Private Sub WriteCollectionElement(ByVal node As JToken, ByVal element As Object)

         If element Is Nothing Then
            'Nothing to write
            Return
         End If

         Dim parent As JObject
         Dim value As JValue

         ' Nested containers become JSON objects through ObjectJsonHelper. IConvertible values
         ' become invariant-culture strings, so 1.5 is written as "1.5" whatever the current
         ' culture. Anything else uses ToString.
         If TypeOf element Is IObjectPropertyContainer Then
            parent = New JObject
            Me.WriteObjectToNode(parent, node)
            ObjectJsonHelper.WriteToJToken(element, parent, False, Me.WriterResolver)
         ElseIf TypeOf element Is IConvertible Then
            value = New JValue(Convert.ToString(element, CultureInfo.InvariantCulture))
            Me.WriteObjectToNode(value, node)
         Else
            value = New JValue(element.ToString())
            Me.WriteObjectToNode(value, node)
         End If

      End Sub

      Private Sub WriteObjectToNode(ByVal obj As Object, ByVal node As JToken)

         ' The JProperty test must come first because JProperty is itself a JContainer. Token
         ' kinds that are neither are ignored.
         If TypeOf node Is JProperty Then
            DirectCast(node, JProperty).Value = TryCast(obj, JToken)
         ElseIf TypeOf node Is JContainer Then
            DirectCast(node, JContainer).Add(obj)
         End If

      End Sub

      ''' <summary>
      ''' Produces the scalar stored in the JValue by applying attribute rules in a fixed order:
      ''' numeric representation, then the first applicable value conversion, then enum handling,
      ''' then representation and precision rules for IConvertible values.
      ''' </summary>
      Protected Overridable Function GetValue() As Object

         Dim value As Object = Me.ObjectToWrite.Value

         ' Binary and hexadecimal return a string at once; any other representation falls through
         ' with value unchanged. This branch requires the value to convert to Int64.
         If Me.ObjectToWrite.HasAttribute(Of NumericRepresentationAttribute)() Then
            Dim numberValue As Int64 = CType(value, IConvertible).ToInt64(CultureInfo.InvariantCulture)
            Dim customAttribute As NumericRepresentationAttribute
            customAttribute = Me.ObjectToWrite.GetAttribute(Of NumericRepresentationAttribute)()
            Select Case customAttribute.Representation
               Case NumericRepresentation.Binary
                  Return NumericRepresentationHelper.NumberToString(numberValue, NumericRepresentation.Binary)
               Case NumericRepresentation.Hexadecimal
                  Return NumericRepresentationHelper.NumberToString(numberValue, NumericRepresentation.Hexadecimal)
            End Select
         End If

         Dim conversions As IEnumerable(Of PropertyValueConversionAttribute) = Me.ObjectToWrite.GetAttributes _
            (GetType(PropertyValueConversionAttribute), True).OfType(Of PropertyValueConversionAttribute)()

         ' Only the first conversion that accepts the value is applied, and its result feeds every
         ' later step.
         For Each conv As PropertyValueConversionAttribute In conversions
            If conv.CanConvert(Me.ObjectToWrite, value, GetType(String)) Then
               value = conv.Convert(Me.ObjectToWrite, value, GetType(String))
               Exit For
            End If
         Next

         ' The enum test looks at the declared ValueType, not the converted value.
         If Me.ObjectToWrite.ValueType.IsEnum Then
            'Enumerations processing

            Dim repAtrr As ValueRepresentationAttribute = DirectCast(Me.ObjectToWrite.GetAttribute(GetType(ValueRepresentationAttribute)), ValueRepresentationAttribute)
            ' With AsString, the member name is passed through the resolver's representation map;
            ' otherwise the enum is written as its Int32 value.
            If repAtrr IsNot Nothing AndAlso repAtrr.Representation = ValueRepresentation.AsString Then
               Dim enumValue As String = value.ToString()
               Dim altRepMap As Tools.RepresentationMap = Me.AttributeResolver.GetJsonPropertyEnumMemberRepresentationMap(Me.ObjectToWrite)
               Return altRepMap.GetAlternateRepresentation(enumValue)
            Else
               'Value is an enum, write as integer
               Return Convert.ToInt32(value)
            End If

         ElseIf value Is Nothing Then
            ' Nothing becomes an empty string, not JSON null.
            Return String.Empty
         ElseIf TypeOf value Is IConvertible Then

            'In case when the property is bound to a declared object, 
            'it will be resolved via the numerical resolution attribute
            'rather than with the defined type.
            Dim num_rep_attr As ValueRepresentationAttribute = DirectCast(Me.ObjectToWrite.GetAttribute(GetType(ValueRepresentationAttribute)), ValueRepresentationAttribute)
            ' A representation attribute overrides the type: AsNumeric yields an Int32 and
            ' AsString an invariant-culture string; other representations fall through.
            If num_rep_attr IsNot Nothing Then
               If num_rep_attr.Representation = ValueRepresentation.AsNumeric Then
                  Return CType(value, IConvertible).ToInt32(CultureInfo.InvariantCulture)
               ElseIf num_rep_attr.Representation = ValueRepresentation.AsString Then
                  Return CType(value, IConvertible).ToString(CultureInfo.InvariantCulture)
               End If
            End If

            Dim precisionAttr As NumericPrecisionAttribute = DirectCast(Me.ObjectToWrite.GetAttribute(GetType(NumericPrecisionAttribute)), NumericPrecisionAttribute)
            ' Without the attribute the null-conditional yields Nothing and the branch is skipped.
            ' With zero decimals, ToInt32 rounds half to even, e.g. 2.5 gives 2 and 3.7 gives 4.
            If precisionAttr?.NumberOfDecimals = 0 Then
               Return CType(value, IConvertible).ToInt32(CultureInfo.InvariantCulture)
            End If

            ' Single and Double are round-tripped through an invariant-culture string, and the
            ' returned value keeps its type.
            If TypeOf value Is Single Then
               Return Convert.ToSingle(CType(value, IConvertible).ToString(CultureInfo.InvariantCulture), CultureInfo.InvariantCulture)
            ElseIf TypeOf value Is Double Then
               Return Convert.ToDouble(CType(value, IConvertible).ToString(CultureInfo.InvariantCulture), CultureInfo.InvariantCulture)
            End If

            ' Other IConvertible values are returned unchanged, as are non-convertible ones below.
            Return value

         Else
            Return value
         End If

      End Function

#End Region

      ''' <summary>
      ''' Selects the key for WriteCollectionAsMap: element keys, zero-based indexes, or one-based
      ''' positions.
      ''' </summary>
      Private Enum CollectionJsonMapType
         Key
         Index
         Position
      End Enum


   End Class
End Namespace
