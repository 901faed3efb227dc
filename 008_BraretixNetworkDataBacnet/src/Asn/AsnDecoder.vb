' Turns an encoded byte array into an instance of a given .NET type by walking the tag tree from
' AsnTagDecoder alongside the member descriptions that AsnUtils.GetTypeInfo and AsnMemberInfo give
' for each type. Decode makes the empty target and DecodeObject picks the root path. DecodeMember
' then dispatches to the sequence, choice, list and primitive decoders, which call back into it
' for nested members. Tags are removed from their parent's ChildrenTags as they are consumed, so
' the order of member visits decides which tag each member takes. Primitive decoders read
' big-endian tag data and throw InvalidAsnTagException when it is too short.
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools

Namespace Asn

  Public Class AsnDecoder

    ''' <summary>
    ''' Private so that instances exist only inside Decode, one per call.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Builds a default target first: String gives an empty string, an array type gives a
    ''' zero-length array, and any other type needs a parameterless constructor for Activator.
    ''' Nothing or empty data returns that default without touching the tag decoder.
    ''' </summary>
    Public Shared Function Decode(objectType As Type, data As Byte()) As Object
      Dim objectToDecode As Object

      If objectType Is GetType(String) Then
        objectToDecode = String.Empty
      ElseIf objectType.IsArray Then
        objectToDecode = System.Array.CreateInstance(objectType.GetElementType(), 0)
      Else
        objectToDecode = Activator.CreateInstance(objectType)
      End If

      If data Is Nothing OrElse data.Length = 0 Then
        Return objectToDecode
      End If

      Dim decoder As New AsnDecoder()
      Return decoder.DecodeObject(objectToDecode, data)
    End Function

    Private Function DecodeObject(objectToDecode As Object, data As Byte()) As Object
      ' The root tag's children hold the encoded members, so a primitive root is read from its
      ' first child rather than from the root itself.
      Dim rootTag As AsnTagInfo = AsnTagDecoder.Decode(data)
      Dim rootMember As AsnMemberInfo = AsnMemberInfo.GetRootMember(objectToDecode)

      If rootMember.DataType = AsnMemberDataType.Primitive Then
        objectToDecode = DecodePrimitiveValue(rootTag.ChildrenTags(0).TagNumber, rootMember, rootTag.ChildrenTags(0))
      Else
        ' A root of ObjectPropertyCollection(Of T) is decoded through a SequenceOfWrapper(Of T)
        ' built at run time, and the wrapper's Objects list is returned in its place. The Objects
        ' access is late-bound.
        If objectToDecode.GetType().IsGenericType AndAlso objectToDecode.GetType().GetGenericTypeDefinition Is GetType(ObjectPropertyCollection(Of )) Then
          Dim sequenceOfType As Type = GetType(SequenceOfWrapper(Of )).MakeGenericType(objectToDecode.GetType().GetGenericArguments()(0))
          objectToDecode = Activator.CreateInstance(sequenceOfType)
          DecodeMember(objectToDecode, rootMember, rootTag, False)
          objectToDecode = objectToDecode.Objects
        Else
          DecodeMember(objectToDecode, rootMember, rootTag, False)
        End If
      End If

      Return objectToDecode
    End Function

    ''' <summary>
    ''' decodeReferenceDataType is True only when DecodeArrayOrSequenceOf decodes a single element,
    ''' which skips the list branches so an element is not treated as a whole list again.
    ''' </summary>
    Private Function DecodeMember(currentObject As Object, member As AsnMemberInfo, parentTag As AsnTagInfo, decodeReferenceDataType As Boolean) As Object
      ' AnyValue keeps the raw bytes of its tag even when no typed value can be decoded.
      If TypeOf currentObject Is AnyValue Then
        DirectCast(currentObject, AnyValue).SourceBytes = parentTag.GetBytes()
      End If

      ' A wrapper type stands for its first member. When that member is primitive, the value is
      ' decoded with the member's declared primitive type and stored straight into the wrapper.
      If member.DataType = AsnMemberDataType.SingleMemberWrapper Then
        Dim typeInfo As AsnTypeInfo = AsnUtils.GetTypeInfo(currentObject.[GetType]())
        member = typeInfo.Members(0)

        If typeInfo.Members(0).DataType = AsnMemberDataType.Primitive Then
          member.SetMemberValue(currentObject, DecodePrimitiveValue(member.PrimitiveDataType, member, parentTag))
          Return currentObject
        End If
      End If

      If Not decodeReferenceDataType AndAlso (member.IsSequenceOf OrElse member.IsArray) Then
        Return DecodeArrayOrSequenceOf(currentObject, member, parentTag)
      ElseIf Not decodeReferenceDataType AndAlso TypeOf currentObject Is AnyValue Then
        Dim currentAnyValue As AnyValue = DirectCast(currentObject, AnyValue)

        ' An AnyValue with several children becomes a list. With constructed children it is
        ' returned holding only its source bytes.
        If parentTag.ChildrenTags.Count > 1 Then

          If parentTag.ContainsConstructedChildren() Then
            Return currentAnyValue
          End If

          ' When every child has the same primitive tag, the list is typed with that tag's system
          ' type. Otherwise it holds Object. Both lists allow nulls because a Null tag decodes to
          ' Nothing. Reflection is used because the element type is known only at run time.
          If parentTag.IsAllChildrenTagsOfSamePrimitiveType() Then
            Dim primitiveElementSystemType As Type = AsnUtils.GetSystemTypeFromPrimitiveType(CType(parentTag.ChildrenTags(0).TagNumber, AsnPrimitiveType))
            currentAnyValue.Value = Activator.CreateInstance(GetType(ObjectPropertyCollection(Of )).MakeGenericType(primitiveElementSystemType))
            Dim allowNullValues As Reflection.PropertyInfo = currentAnyValue.Value.GetType().GetProperty("AllowNullValues", Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.GetProperty)
            allowNullValues.SetValue(currentAnyValue.Value, True, Nothing)
          Else
            currentAnyValue.Value = New ObjectPropertyCollection(Of Object)()
            DirectCast(currentAnyValue.Value, Braretix.Shared.Collections.PowerList(Of Object)).AllowNullValues = True
          End If

          Dim typeInfo As AsnTypeInfo = AsnUtils.GetTypeInfo(currentObject.[GetType]())
          Return DecodeArrayOrSequenceOf(currentObject, typeInfo.Members(0), parentTag)
        End If
      End If

      Select Case member.DataType
        Case AsnMemberDataType.Primitive
          Return DecodePrimitiveValue(currentObject, member, parentTag)
        Case AsnMemberDataType.Sequence, AsnMemberDataType.SequenceInline
          Return DecodeSequence(currentObject, member, parentTag)
        Case AsnMemberDataType.Choice, AsnMemberDataType.ChoiceInline
          Return DecodeChoice(currentObject, member, parentTag)
        Case Else
          Return Nothing
      End Select
    End Function

    ''' <summary>
    ''' Visits every declared member in order. Each visit removes the tag it used, so a later member
    ''' that falls back to the first remaining child gets the next unconsumed tag.
    ''' </summary>
    Private Function DecodeSequence(currentObject As Object, parentMember As AsnMemberInfo, parentTag As AsnTagInfo) As Object
      Dim typeInfo As AsnTypeInfo = AsnUtils.GetTypeInfo(currentObject.[GetType]())
      Dim childMember As AsnMemberInfo

      For Each childMember In typeInfo.Members
        AssignChildMember(currentObject, typeInfo, parentMember, childMember, parentTag)
      Next

      Return currentObject
    End Function

    ''' <summary>
    ''' Finds the tag for one member, decodes it and stores it in currentObject. The tag is then
    ''' removed from parentTag.
    ''' </summary>
    Private Sub AssignChildMember(currentObject As Object, typeInfo As AsnTypeInfo, parentMember As AsnMemberInfo, childMember As AsnMemberInfo, parentTag As AsnTagInfo)
      Dim childTag As AsnTagInfo = Nothing

      ' An inline choice under an opening tag of an untagged parent is looked up one level higher,
      ' among the opening tag's siblings.
      If parentTag.TagType = AsnTagType.OpeningTag AndAlso Not parentMember.IsContextSpecificTagNumber AndAlso
         childMember.DataType = AsnMemberDataType.ChoiceInline AndAlso childMember.DataType <> AsnMemberDataType.SequenceInline Then
        parentTag = parentTag.ParentTag
      End If

      ' Tag choice: an array parent's tag is the element itself, and a context-tagged member is
      ' found by its tag number. Inline and sequence-of members share the parent's tag, and a
      ' typed primitive is found by its primitive type number.
      If parentMember.IsArray Then
        childTag = parentTag
      ElseIf childMember.IsContextSpecificTagNumber Then
        childTag = parentTag.GetChildTagFromTagNumber(childMember.TagNumber)
      ElseIf childMember.IsSequenceOf OrElse childMember.DataType = AsnMemberDataType.SequenceInline OrElse childMember.DataType = AsnMemberDataType.ChoiceInline Then
        childTag = parentTag
      ElseIf childMember.DataType = AsnMemberDataType.Primitive AndAlso childMember.PrimitiveDataType <> AsnPrimitiveType.AnyType Then
        childTag = parentTag.GetChildTagFromTagNumber(CInt(childMember.PrimitiveDataType))
      End If

      ' With no match, a member that is not context-tagged takes the first remaining child. A
      ' missing mandatory member throws, and a missing optional member is left unset.
      If childTag Is Nothing AndAlso parentTag.ChildrenTags.Count > 0 AndAlso Not childMember.IsContextSpecificTagNumber Then
        childTag = parentTag.ChildrenTags(0)
      ElseIf childTag Is Nothing AndAlso Not childMember.IsOptional Then
        Throw New InvalidAsnTagException($"The tag for the member ""{childMember.ReflectionMember.Name}"" in object ""{childMember.ReflectionMember.DeclaringType.FullName}"" cannot be found.")
      ElseIf childTag Is Nothing Then
        Return
      End If

      Dim childObject As Object

      ' Lists live inside currentObject, so they decode into it and are not assigned afterwards.
      ' Constructed members get a fresh instance, while primitives start from Nothing.
      If childMember.IsSequenceOf OrElse childMember.IsArray Then
        childObject = currentObject
      ElseIf childMember.DataType <> AsnMemberDataType.Primitive Then
        childObject = childMember.CreateInstance()
      Else
        childObject = Nothing
      End If

      childObject = DecodeMember(childObject, childMember, childTag, False)

      If Not childMember.IsSequenceOf AndAlso Not childMember.IsArray Then
        childMember.SetMemberValue(currentObject, childObject)
      End If

      ' Removal happens on parentTag after any move to its parent above, so the tag is dropped
      ' from the level it was found in.
      parentTag.ChildrenTags.Remove(childTag)
    End Sub

    ''' <summary>
    ''' Selects the alternative from a single tag and then decodes it like a sequence member. In an
    ''' array the parent tag is itself the element, so its own number is used. Otherwise the first
    ''' child decides, matched by tag number when it is context-specific and by primitive type when
    ''' it is not. An unmatched number throws.
    ''' </summary>
    Private Function DecodeChoice(currentObject As Object, parentMember As AsnMemberInfo, parentTag As AsnTagInfo) As Object
      Dim typeInfo As AsnTypeInfo = AsnUtils.GetTypeInfo(currentObject.[GetType]())
      Dim tagNumber As Integer
      Dim childMember As AsnMemberInfo

      If parentMember.IsArray Then

        If parentTag.TagType = AsnTagType.PrimitiveTag Then
          childMember = typeInfo.Members.GetMemberFromPrimitiveType(CType(parentTag.TagNumber, AsnPrimitiveType))
        Else
          childMember = typeInfo.Members.GetMemberFromTagNumber(parentTag.TagNumber)
        End If

        tagNumber = parentTag.TagNumber
      ElseIf parentTag.ChildrenTags(0).IsContextSpecificTag() Then
        childMember = typeInfo.Members.GetMemberFromTagNumber(parentTag.ChildrenTags(0).TagNumber)
        tagNumber = parentTag.ChildrenTags(0).TagNumber
      Else
        childMember = typeInfo.Members.GetMemberFromPrimitiveType(CType(parentTag.ChildrenTags(0).TagNumber, AsnPrimitiveType))
        tagNumber = parentTag.ChildrenTags(0).TagNumber
      End If

      If childMember IsNot Nothing Then
        AssignChildMember(currentObject, typeInfo, parentMember, childMember, parentTag)
      Else
        Throw New InvalidAsnTagException($"Unable to find the member for the tag number {tagNumber} in the object ""{currentObject.[GetType]().FullName}"".")
      End If

      Return currentObject
    End Function

    ''' <summary>
    ''' Adds one element per pass until the parent has no children left. A primitive element removes
    ''' its tag explicitly. A constructed element depends on the nested decode removing the tags it
    ''' consumes, which is what ends the loop.
    ''' </summary>
    Private Function DecodeArrayOrSequenceOf(currentObject As Object, parentMember As AsnMemberInfo, parentTag As AsnTagInfo) As Object
      Dim targetList As IList = CType(parentMember.GetMemberValue(currentObject, True), IList)

      While parentTag.ChildrenTags.Count > 0
        Dim element As Object

        If parentMember.DataType = AsnMemberDataType.Primitive Then
          element = DecodeMember(Nothing, parentMember, parentTag.ChildrenTags(0), True)
          parentTag.ChildrenTags.RemoveAt(0)
        Else
          ' An AnyValue list made above sets the element type from its generic argument instead of
          ' the member's declared type.
          If TypeOf currentObject Is AnyValue AndAlso TypeOf DirectCast(currentObject, AnyValue).Value Is IList Then
            element = Activator.CreateInstance(DirectCast(currentObject, AnyValue).Value.GetType().GetGenericArguments()(0))
          Else
            element = parentMember.CreateInstance()
          End If

          element = DecodeMember(element, parentMember, parentTag, True)
        End If

        ' Decoded integers come back at the narrowest width for their byte count, so they are
        ' converted to the list's element type. For example, a 2-byte UInt16 added to a List(Of
        ' UInt32) becomes a UInt32.
        If TypeOf element Is IConvertible AndAlso targetList.[GetType]().IsGenericType Then
          Dim t As Type = targetList.[GetType]().GetGenericArguments()(0)
          element = Convert.ChangeType(element, t)
        End If

        targetList.Add(element)
      End While

      Return currentObject
    End Function

    ''' <summary>
    ''' A context-specific tag does not carry its type, so the member supplies it. An application
    ''' tag's number is the primitive type itself.
    ''' </summary>
    Private Function DecodePrimitiveValue(currentObject As Object, member As AsnMemberInfo, tag As AsnTagInfo) As Object
      Dim primitiveType As AsnPrimitiveType

      If tag.TagType = AsnTagType.ContextSpecificTag Then
        primitiveType = member.GetPrimitiveType(currentObject)
      Else
        primitiveType = CType(tag.TagNumber, AsnPrimitiveType)
      End If

      Return DecodePrimitiveValue(primitiveType, member, tag)
    End Function

    Private Function DecodePrimitiveValue(primitiveType As AsnPrimitiveType, member As AsnMemberInfo, tag As AsnTagInfo) As Object
      Select Case primitiveType
        Case AsnPrimitiveType.Null
          Return DecodeNull(tag)
        Case AsnPrimitiveType.Boolean
          Return DecodeBoolean(tag)
        Case AsnPrimitiveType.UnsignedInteger
          Return DecodeUnsignedInteger(tag)
        Case AsnPrimitiveType.SignedInteger
          Return DecodeSignedInteger(tag)
        Case AsnPrimitiveType.CharacterString
          Return DecodeCharacterString(tag)
        Case AsnPrimitiveType.OctetString
          Return DecodeOctetString(tag)
        Case AsnPrimitiveType.BitString
          Return DecodeBitString(tag, member)
        Case AsnPrimitiveType.ObjectIdentifier
          Return DecodeObjectIdentifier(tag)
        Case AsnPrimitiveType.Enumerated
          ' CInt turns whichever unsigned width DecodeUnsignedInteger returned into an Integer
          ' before the enum conversion.
          Dim tempEnumInt As Integer = CInt(DecodeEnumerated(tag))

          If member.TargetMemberType.IsEnum Then
            Return [Enum].ToObject(member.TargetMemberType, tempEnumInt)
          Else
            Return tempEnumInt
          End If
        Case AsnPrimitiveType.Real
          Return DecodeReal(tag)
        Case AsnPrimitiveType.[Double]
          Return DecodeDouble(tag)
        Case AsnPrimitiveType.Date
          Return DecodeDate(tag)
        Case AsnPrimitiveType.Time
          Return DecodeTime(tag)
        Case Else
          Return Nothing
      End Select
    End Function

    Private Function DecodeNull(tag As AsnTagInfo) As Object
      Return Nothing
    End Function

    ''' <summary>
    ''' Only the lowest bit counts: a value of 3 gives True and 2 gives False. A context-specific
    ''' tag keeps the value in its first data byte, while an application tag keeps it in Value.
    ''' </summary>
    Private Function DecodeBoolean(tag As AsnTagInfo) As Object
      Dim value As Integer

      If tag.TagType = AsnTagType.ContextSpecificTag Then
        value = GetTagData(tag, 1)(0)
      Else
        value = tag.Value
      End If

      If (value And &H1) <> 0 Then
        Return True
      Else
        Return False
      End If
    End Function

    ''' <summary>
    ''' The result width follows the data length. Up to 2 bytes gives UInt16, 3 to 4 gives UInt32,
    ''' and more gives UInt64, so data 01 00 00 decodes to UInt32 65536.
    ''' </summary>
    Private Function DecodeUnsignedInteger(tag As AsnTagInfo) As Object
      If tag.DataLength > 4 Then
        ' ToUInt64 returns an Int64, negative for 8 bytes whose top bit is set, so its bits are taken as they are.
        Return BitConverter.ToUInt64(BitConverter.GetBytes(BinaryConverter.ToUInt64(tag.Data, 0, tag.DataLength, Endianness.BigEndian)), 0)
      ElseIf tag.DataLength > 2 Then
        Return Convert.ToUInt32(BinaryConverter.ToUInt64(tag.Data, 0, tag.DataLength, Endianness.BigEndian))
      Else
        Return Convert.ToUInt16(BinaryConverter.ToUInt64(tag.Data, 0, tag.DataLength, Endianness.BigEndian))
      End If
    End Function

    ''' <summary>
    ''' Uses the same width rule as the unsigned decoder, returning Int16, Int32 or Int64.
    ''' </summary>
    Private Function DecodeSignedInteger(tag As AsnTagInfo) As Object
      If tag.DataLength > 4 Then
        Return Convert.ToInt64(BinaryConverter.ToInt64(tag.Data, 0, tag.DataLength, Endianness.BigEndian))
      ElseIf tag.DataLength > 2 Then
        Return Convert.ToInt32(BinaryConverter.ToInt64(tag.Data, 0, tag.DataLength, Endianness.BigEndian))
      Else
        Return Convert.ToInt16(BinaryConverter.ToInt64(tag.Data, 0, tag.DataLength, Endianness.BigEndian))
      End If
    End Function

    Private Function DecodeReal(tag As AsnTagInfo) As Object
      Return BinaryConverter.ToSingle(tag.Data, Endianness.BigEndian)
    End Function

    Private Function DecodeDouble(tag As AsnTagInfo) As Object
      Return BinaryConverter.ToDouble(tag.Data, Endianness.BigEndian)
    End Function

    ''' <summary>
    ''' Clone gives the caller its own array, so changes to the result do not reach the tag data.
    ''' </summary>
    Private Function DecodeOctetString(tag As AsnTagInfo) As Object
      If tag.Data Is Nothing Then
        Return Nothing
      End If

      Return tag.Data.Clone()
    End Function

    ''' <summary>
    ''' The first byte selects the encoding and the remaining bytes are the text. A single-byte
    ''' value gives an empty character array. An unknown encoding byte returns an empty string
    ''' instead of throwing.
    ''' </summary>
    Private Function DecodeCharacterString(tag As AsnTagInfo) As Object
      Dim stringData As Byte() = GetTagData(tag, 1)
      Dim characters As Byte() = New Byte(stringData.Length - 2) {}
      Dim characterEncoding As AsnCharacterEncoding

      characterEncoding = CType(stringData(0), AsnCharacterEncoding)
      Array.Copy(stringData, 1, characters, 0, stringData.Length - 1)

      Select Case characterEncoding
        Case AsnCharacterEncoding.UTF8
          Return System.Text.Encoding.UTF8.GetString(characters)
        Case AsnCharacterEncoding.ISO88591
          Return System.Text.Encoding.GetEncoding(1252).GetString(characters)
        Case AsnCharacterEncoding.ISO10646UCS2
          Return System.Text.Encoding.BigEndianUnicode.GetString(characters)
        Case Else
          Return String.Empty
      End Select
    End Function

    ''' <summary>
    ''' The first data byte is skipped. Each later byte is read from its highest bit down, and every
    ''' set bit adds its running index, so bytes 00 A0 give indices 0 and 2. Add is late-bound,
    ''' because the target may be any ICollection type with an Add method.
    ''' </summary>
    Private Function DecodeBitString(tag As AsnTagInfo, member As AsnMemberInfo) As Object
      Dim bitData As Byte() = GetTagData(tag, 1)
      Dim bytes As Byte() = New Byte(bitData.Length - 2) {}
      Array.Copy(bitData, 1, bytes, 0, bitData.Length - 1)
      Dim bitValues As Object

      If GetType(ICollection).IsAssignableFrom(member.TargetMemberType) Then
        bitValues = Activator.CreateInstance(member.TargetMemberType)
      Else
        bitValues = New BitString(Of Integer)()
      End If

      Dim index As Integer = 0

      For Each value As Byte In bytes

        For bitMask As Integer = 0 To 7

          If (value And (128 >> bitMask)) <> 0 Then
            bitValues.Add(index)
          End If

          index += 1
        Next
      Next

      Return bitValues
    End Function

    Private Function DecodeEnumerated(tag As AsnTagInfo) As Object
      Return DecodeUnsignedInteger(tag)
    End Function

    ''' <summary>
    ''' The year byte is offset by AsnUtils.AsnBaseYear except when it is 255, which is kept as is.
    ''' The day byte is reduced modulo 7 onto System.DayOfWeek, so 7 maps to 0, Sunday, unless it is
    ''' 255.
    ''' </summary>
    Private Function DecodeDate(tag As AsnTagInfo) As Object
      Dim bytes As Byte() = GetTagData(tag, 4)

      If bytes(0) = 255 Then
        Return New DateInfo(bytes(0), bytes(1), bytes(2), If(bytes(3) = 255, CType(255, System.DayOfWeek), CType(bytes(3) Mod 7, System.DayOfWeek)))
      Else
        Return New DateInfo(bytes(0) + AsnUtils.AsnBaseYear, bytes(1), bytes(2), If(bytes(3) = 255, CType(255, System.DayOfWeek), CType(bytes(3) Mod 7, System.DayOfWeek)))
      End If
    End Function

    Private Function DecodeTime(tag As AsnTagInfo) As Object
      Dim bytes As Byte() = GetTagData(tag, 4)
      Return New TimeInfo(bytes(0), bytes(1), bytes(2), bytes(3))
    End Function

    ''' <summary>
    ''' The first four bytes are combined big-endian, bytes(0) shifted by 24 and bytes(3) by 0. The
    ''' top 10 bits give the object type and the low 22 bits the instance, so 00 80 00 05 yields
    ''' type 2 and instance 5.
    ''' </summary>
    Private Function DecodeObjectIdentifier(tag As AsnTagInfo) As Object
      Dim bytes As Byte() = GetTagData(tag, 4)
      Dim value As UInt32
      Dim shift As Integer = 3

      Do
        value = value Or (CUInt(bytes(3 - shift)) << (shift * 8))
        shift -= 1
      Loop While shift >= 0

      Return New ObjectIdentifier(CType((value >> 22) And &H3FF, ObjectType), CInt(value And &H3FFFFF))
    End Function

    ''' <summary>
    ''' Guards every decoder that indexes tag data directly. Nothing or fewer than minimumLength
    ''' bytes throws with the byte count found.
    ''' </summary>
    Private Shared Function GetTagData(tag As AsnTagInfo, minimumLength As Integer) As Byte()
      Dim data As Byte() = tag.Data

      If data Is Nothing OrElse data.Length < minimumLength Then
        Throw New InvalidAsnTagException($"The tag {tag.TagNumber} contains {If(data Is Nothing, 0, data.Length)} bytes, but at least {minimumLength} are required.")
      End If

      Return data
    End Function
  End Class
End Namespace
