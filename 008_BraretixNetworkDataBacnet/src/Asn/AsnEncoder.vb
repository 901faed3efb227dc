Imports System.Text
Imports Braretix.Shared.Tools
Imports Braretix.Shared.Properties


Namespace Asn

    ''' <summary>
    ''' Builds a tree of AsnTagInfo tags from an object graph described by AsnMemberInfo metadata,
    ''' and the bytes come from the root tag. Each primitive takes its context tag number when the
    ''' member asks for one, and its fixed application tag number otherwise.
    ''' </summary>
    Public Class AsnEncoder

#Region " Attributes "

        Private m_CharacterEncoding As AsnCharacterEncoding

#End Region

#Region " Contructor "

        ''' <summary>
        ''' Private, so instances come only from Encode. Each call gets its own encoder with UTF-8
        ''' as the character set.
        ''' </summary>
        Private Sub New()
            m_CharacterEncoding = AsnCharacterEncoding.UTF8
        End Sub

#End Region

#Region " Public Static Methods "

        Public Shared Function Encode(ByVal objectToEncode As Object) As Byte()
            Dim encoder As New AsnEncoder()
            Dim rootTag As AsnTagInfo = encoder.EncodeObject(objectToEncode)
            Return rootTag.GetBytes()
        End Function

#End Region

#Region " Private Methods "

        Private Function EncodeObject(ByVal objectToEncode As Object) As AsnTagInfo
            ' The root tag is numbered -1 and holds the encoded values as its children.
            Dim rootTag As New AsnTagInfo(-1, AsnTagType.RootTag)
            Dim member As AsnMemberInfo = AsnMemberInfo.GetRootMember(objectToEncode)

            If member.DataType = AsnMemberDataType.Primitive Then
                EncodePrimitiveValue(objectToEncode, AsnUtils.GetValueAsnPrimitiveType(objectToEncode), member, rootTag)
            Else
                ' The member info stays the one taken from the original collection; only the value
                ' is swapped for a SequenceOfWrapper holding the same items.
                If objectToEncode.GetType().IsGenericType AndAlso objectToEncode.GetType().GetGenericTypeDefinition Is GetType(ObjectPropertyCollection(Of )) Then

                    ' Special treatment for ObjectProperty Collections: encode them as SequenceOf
                    Dim list As ICollection = objectToEncode

                    Dim seqOfType As Type = GetType(SequenceOfWrapper(Of )).MakeGenericType(objectToEncode.GetType().GetGenericArguments(0))
                    objectToEncode = Activator.CreateInstance(seqOfType)
                    ' Objects is set by late binding, which needs Option Strict Off.
                    objectToEncode.Objects = list

                    EncodeMember(objectToEncode, member, rootTag, False)

                Else
                    EncodeMember(objectToEncode, member, rootTag, False)
                End If
            End If

            Return rootTag
        End Function

        Private Sub EncodeMember(ByVal objectToEncode As Object, ByVal member As AsnMemberInfo, ByVal parentTag As AsnTagInfo, ByVal encodeReferenceDataType As Boolean)

            ' Special case
            If member.DataType = AsnMemberDataType.SingleMemberWrapper Then
                ' A SingleMemberWrapper is used to describe a value that needs to be boxed in a regular class, but for which we do not write the class here, only its member.
                ' What we need to do is remove this wrapper class daata type from the type tree and indirectly pass to its singleMember instead.
                Dim singleMemberFromWrapper As AsnTypeInfo = AsnUtils.GetTypeInfo(objectToEncode.GetType())

                ' Only the first member of the wrapper type is looked at.
                If singleMemberFromWrapper.Members(0).DataType = AsnMemberDataType.Primitive Then
                    ' This is a single primitive wrapper. We need to write directly the primitive value as we will not pass.
                    objectToEncode = singleMemberFromWrapper.Members(0).GetMemberValue(objectToEncode, False)
                    ' The outer member is passed, so the wrapper's own context tag number, if any,
                    ' tags the primitive.
                    EncodePrimitiveValue(objectToEncode, singleMemberFromWrapper.Members(0).GetPrimitiveType(objectToEncode), member, parentTag)
                    ' We are done.
                    Exit Sub
                Else
                    ' The wrapper object is kept as the value, so a list member is read from it in
                    ' EncodeArrayOrSequenceOf.
                    member = singleMemberFromWrapper.Members(0)
                End If
            End If

            ' List items come back here with encodeReferenceDataType True, so each item is encoded
            ' by its type instead of being taken for the list again.
            If Not encodeReferenceDataType AndAlso (member.IsSequenceOf OrElse member.IsArray) Then
                EncodeArrayOrSequenceOf(objectToEncode, member, parentTag)
                Exit Sub
            End If

            ' Determine equivalent primitive type :
            Dim primitiveType As AsnPrimitiveType = AsnUtils.GetAsnPrimitiveType(member.TargetMemberType)

            ' A non-primitive member whose target type maps to a primitive is passed as Nothing,
            ' so it gets the application tag, not a context tag.
            If primitiveType <> AsnPrimitiveType.NotDefined Then
                ' Primitive type. MemberInfo data type has probably been overridden.
                If member.DataType = AsnMemberDataType.Primitive Then
                    EncodePrimitiveValue(objectToEncode, primitiveType, member, parentTag)
                Else
                    ' Type has probably been overridden with modified physical data type. 
                    EncodePrimitiveValue(objectToEncode, primitiveType, Nothing, parentTag)
                End If
            Else
                ' ASN BuiltIn complex type.
                Select Case member.DataType
                    Case AsnMemberDataType.Sequence, AsnMemberDataType.SequenceInline
                        EncodeSequence(objectToEncode, member, parentTag)
                    Case AsnMemberDataType.Choice, AsnMemberDataType.ChoiceInline
                        EncodeChoice(objectToEncode, member, parentTag)
                    Case AsnMemberDataType.Primitive 'Primitive - not expected to occur (would have been handled before)
                        EncodePrimitiveValue(objectToEncode, member.GetPrimitiveType(objectToEncode), member, parentTag)
                End Select

            End If

        End Sub

        Private Sub EncodeSequence(ByVal objectToEncode As Object, ByVal parentMember As AsnMemberInfo, ByVal parentTag As AsnTagInfo)

            ' Get sequence data type :
            Dim typeInfo As AsnTypeInfo = AsnUtils.GetTypeInfo(objectToEncode.GetType())

            For Each member As AsnMemberInfo In typeInfo.Members

                If member.IsConstructed Then
                    ' Create child opening tag : (this will be added only if the child object being encoded returns non-null bytes)
                    Dim constructedTag As AsnTagInfo = parentTag ' Will use directly the parent tag if we have no context specific tag.
                    ' With a negative TagNumber no opening tag is made and the value goes straight
                    ' into the parent.
                    If member.TagNumber >= 0 Then
                        ' The opening tag is added before the value is encoded, so its place among
                        ' siblings follows member order. It is taken out again below when an
                        ' optional value is null.
                        constructedTag = New AsnTagInfo(member.TagNumber, AsnTagType.OpeningTag)
                        parentTag.ChildrenTags.Add(constructedTag)
                    End If

                    If member.IsSequenceOf OrElse member.IsArray Then
                        ' Lists get the containing object, not the list, because
                        ' EncodeArrayOrSequenceOf reads the list itself. A null list adds no
                        ' children but keeps the opening tag.
                        EncodeMember(objectToEncode, member, constructedTag, False)
                    Else
                        Dim memberValue As Object = member.GetMemberValue(objectToEncode, False)

                        ' A null value of a required member is still passed on to be encoded.
                        If memberValue IsNot Nothing OrElse Not member.IsOptional Then
                            EncodeMember(memberValue, member, constructedTag, False)
                        Else
                            ' Constructed member value is non existent : we are not encoding it so we will remove the tag.
                            parentTag.ChildrenTags.Remove(constructedTag)
                        End If
                    End If

                Else
                    ' Simple member.
                    Dim memberValue As Object = member.GetMemberValue(objectToEncode, False)
                    ' An optional simple member with a null value is left out, with no tag at all.
                    If memberValue IsNot Nothing OrElse Not member.IsOptional Then
                        EncodeMember(memberValue, member, parentTag, False)
                    End If
                End If
            Next

        End Sub

        Private Sub EncodeChoice(ByVal objectToEncode As Object, ByVal parentMember As AsnMemberInfo, ByVal parentTag As AsnTagInfo)
            ' Get sequence data type :
            Dim typeInfo As AsnTypeInfo = AsnUtils.GetTypeInfo(objectToEncode.GetType())
            Dim chosenMember As AsnMemberInfo = Nothing

            ' Compute chosen member (if any should be :)
            For Each member As AsnMemberInfo In typeInfo.Members
                ' The loop does not stop at the first match, so when several members are set, the
                ' last one in member order is encoded.
                If member.GetMemberValue(objectToEncode, False) IsNot Nothing Then
                    chosenMember = member
                End If
            Next

            ' A choice with no member set is its Null member, when it has one (a relinquished priority slot).
            If chosenMember Is Nothing Then chosenMember = typeInfo.Members.FirstOrDefault(Function(m) m.PrimitiveDataType = AsnPrimitiveType.Null)
            If chosenMember Is Nothing Then
                Throw New Exception("Choice element only has null values.")
            End If

            If chosenMember.IsConstructed Then
                ' If the chosen member is constructed (has an opening and a closing tag), add the corresponding tag.
                Dim constructedTag As New AsnTagInfo(chosenMember.TagNumber, AsnTagType.OpeningTag)
                parentTag.ChildrenTags.Add(constructedTag)
                EncodeMember(chosenMember.GetMemberValue(objectToEncode, False), chosenMember, constructedTag, False)
            Else
                ' Directly pass the returned value to our own parent taag as no tag should be added here.
                EncodeMember(chosenMember.GetMemberValue(objectToEncode, False), chosenMember, parentTag, False)
            End If
        End Sub

        Private Sub EncodeArrayOrSequenceOf(ByVal objectToEncode As Object, ByVal parentMember As AsnMemberInfo, ByVal parentTag As AsnTagInfo)
            ' Items are written one after another under the same parent, with no opening tag per
            ' item.
            Dim sequenceOfOrArray As System.Collections.IList = parentMember.GetMemberValue(objectToEncode, False)

            If sequenceOfOrArray IsNot Nothing Then

                For Each objectValue As Object In sequenceOfOrArray
                    EncodeMember(objectValue, parentMember, parentTag, True)
                Next

            End If
        End Sub


        Private Sub EncodePrimitiveValue(ByVal value As Object, ByVal primitiveType As AsnPrimitiveType, ByVal member As AsnMemberInfo, ByVal parentTag As AsnTagInfo)
            ' AnyType is resolved from the runtime type of the value.
            If primitiveType = AsnPrimitiveType.AnyType Then
                primitiveType = AsnUtils.GetValueAsnPrimitiveType(value)
            End If

            Dim primitiveTag As AsnTagInfo
            Select Case primitiveType
                Case AsnPrimitiveType.Null
                    primitiveTag = EncodeNull(member)
                Case AsnPrimitiveType.Boolean
                    primitiveTag = EncodeBoolean(value, member)
                Case AsnPrimitiveType.UnsignedInteger
                    primitiveTag = EncodeUnsignedInteger(value, member)
                Case AsnPrimitiveType.SignedInteger
                    primitiveTag = EncodeSignedInteger(value, member)
                Case AsnPrimitiveType.Real
                    primitiveTag = EncodeReal(value, member)
                Case AsnPrimitiveType.Double
                    ' Historically, reals have been encoded as doubles : but we need to have both
                    primitiveTag = EncodeDouble(value, member)
                Case AsnPrimitiveType.OctetString
                    primitiveTag = EncodeOctetString(value, member)
                Case AsnPrimitiveType.CharacterString
                    primitiveTag = EncodeCharacterString(value, member)
                Case AsnPrimitiveType.BitString
                    primitiveTag = EncodeBitString(value, member)
                Case AsnPrimitiveType.Enumerated
                    primitiveTag = EncodeEnumerated(value, member)
                Case AsnPrimitiveType.Date
                    primitiveTag = EncodeDate(value, member)
                Case AsnPrimitiveType.Time
                    primitiveTag = EncodeTime(value, member)
                Case AsnPrimitiveType.ObjectIdentifier
                    primitiveTag = EncodeObjectIdentifier(value, member)
                Case Else
                    ' Type not set as encodable.
                    primitiveTag = Nothing
            End Select

            ' Tags are appended, so sibling order is the order of the calls.
            parentTag.ChildrenTags.Add(primitiveTag)
        End Sub


        Private Function EncodeNull(ByVal member As AsnMemberInfo) As AsnTagInfo
            If member IsNot Nothing AndAlso member.IsContextSpecificTagNumber Then
                Return New AsnTagInfo(member.TagNumber, AsnTagType.ContextSpecificTag) ' Nul does not have data.
            Else
                Return New AsnTagInfo(0, AsnTagType.PrimitiveTag) ' Nul does not have data.
            End If
        End Function

        Private Function EncodeBoolean(ByVal value As Boolean, ByVal member As AsnMemberInfo) As AsnTagInfo
            If member IsNot Nothing AndAlso member.IsContextSpecificTagNumber Then
                Dim valueTagNumber As Integer = member.TagNumber
                ' In this branch the check is always true, so the tag is always context specific.
                Dim valueTagType As Integer = IIf(member.IsContextSpecificTagNumber, AsnTagType.ContextSpecificTag, AsnTagType.PrimitiveTag)
                Dim valueBytes As [Byte]() = New [Byte](0) {}
                ' Convert.ToByte gives 1 for True and 0 for False; in both branches the value
                ' travels as one data byte.
                valueBytes(0) = Convert.ToByte(value)
                Return New AsnTagInfo(valueTagNumber, CType(valueTagType, AsnTagType), valueBytes)
            Else
                Dim valueTagNumber As Integer = 1
                Dim valueTagType As Integer = AsnTagType.PrimitiveTag
                Dim valueBytes As [Byte]() = New [Byte](0) {}
                valueBytes(0) = Convert.ToByte(value)
                Return New AsnTagInfo(valueTagNumber, CType(valueTagType, AsnTagType), valueBytes)
            End If
        End Function

        Private Function EncodeUnsignedInteger(ByVal value As Int64, ByVal member As AsnMemberInfo) As AsnTagInfo
            ' BACent Unsigned Integer is encoded using 1, 2, 3 or 4 bytes, because unsigned integers can have any values.
            Dim valueByteCount As Integer = GetMinimumIntegerByteLength(value)
            ' Most significant byte first. Example: 300 takes 2 bytes, 01 2C.
            Dim valueBytes As Byte() = New Byte(valueByteCount - 1) {}
            For i As Integer = valueByteCount - 1 To 0 Step -1
                valueBytes(valueByteCount - i - 1) = CByte((value >> i * 8) And &HFF)
            Next

            If member IsNot Nothing AndAlso member.IsContextSpecificTagNumber Then
                Return New AsnTagInfo(member.TagNumber, AsnTagType.ContextSpecificTag, valueBytes)
            Else
                Return New AsnTagInfo(2, AsnTagType.PrimitiveTag, valueBytes)
            End If
        End Function

        Private Function EncodeSignedInteger(ByVal value As Int64, ByVal member As AsnMemberInfo) As AsnTagInfo
            ' BACnet Signed Integer is encoded using 1, 2, 3 or 4 bytes, becaus signed integers can have any values.
            ' In details it is encoded in two's complement.

            Dim valueByteCount As Integer = GetMinimumIntegerByteLength(value)
            Dim valueBytes As Byte() = New Byte(valueByteCount - 1) {}
            For i As Integer = valueByteCount - 1 To 0 Step -1
                valueBytes(valueByteCount - i - 1) = CByte((value >> (i * 8)) And &HFF)
            Next

            ' In two's complement the top bit of the first byte must match the sign. Example: 200
            ' gives C8, which reads as negative, so 00 is put in front to give 00 C8. -200 gives
            ' 38, which reads as positive, so FF is put in front to give FF 38. -128 stays 80.
            If valueByteCount > 0 AndAlso value > 0 AndAlso (valueBytes(0) And 128) > 0 Then
                ' Special case : the value is positive and we are saying it is negative because the high order bit is 1 because the maximum value was used to encode it.
                ' We add a byte to tell that is is positive by adding at 0 on an extra byte on the left.
                Dim savedValueBytes As Byte() = valueBytes
                ' The new first byte is left at 00, the sign byte for a positive value.
                valueBytes = New Byte(valueByteCount + 1 - 1) {} ' Add one item to the left.
                Array.Copy(savedValueBytes, 0, valueBytes, 1, savedValueBytes.Length)
            ElseIf valueByteCount > 0 AndAlso value < 0 AndAlso (valueBytes(0) And 128) = 0 Then
                ' The value is negative but the high order bit is 0 : add a sign byte on the left.
                Dim savedValueBytes As Byte() = valueBytes
                valueBytes = New Byte(valueByteCount + 1 - 1) {}
                valueBytes(0) = &HFF
                Array.Copy(savedValueBytes, 0, valueBytes, 1, savedValueBytes.Length)
            End If


            If member IsNot Nothing AndAlso member.IsContextSpecificTagNumber Then
                Return New AsnTagInfo(member.TagNumber, AsnTagType.ContextSpecificTag, valueBytes)
            Else
                Return New AsnTagInfo(3, AsnTagType.PrimitiveTag, valueBytes)
            End If
        End Function

        Private Function EncodeReal(ByVal value As Single, ByVal member As AsnMemberInfo) As AsnTagInfo
            ' Floating point values are encoded using 4 bytes.
            If member IsNot Nothing AndAlso member.IsContextSpecificTagNumber Then
                ' The bytes are in big-endian (network) order, the order DecodeReal reads;
                ' EncodeDouble follows the same rule.
                Return New AsnTagInfo(member.TagNumber, AsnTagType.ContextSpecificTag, BinaryConverter.GetBytes(value, Endianness.BigEndian))
            Else
                Return New AsnTagInfo(4, AsnTagType.PrimitiveTag, BinaryConverter.GetBytes(value, Endianness.BigEndian))
            End If
        End Function

        Private Function EncodeDouble(ByVal value As Double, ByVal member As AsnMemberInfo) As AsnTagInfo
            If member IsNot Nothing AndAlso member.IsContextSpecificTagNumber Then
                Return New AsnTagInfo(member.TagNumber, AsnTagType.ContextSpecificTag, BinaryConverter.GetBytes(value, Endianness.BigEndian))
            Else
                Return New AsnTagInfo(5, AsnTagType.PrimitiveTag, BinaryConverter.GetBytes(value, Endianness.BigEndian))
            End If
        End Function

        Private Function EncodeOctetString(ByVal Value As Byte(), ByVal member As AsnMemberInfo) As AsnTagInfo
            If member IsNot Nothing AndAlso member.IsContextSpecificTagNumber Then
                Return New AsnTagInfo(member.TagNumber, AsnTagType.ContextSpecificTag, value)
            Else
                Return New AsnTagInfo(6, AsnTagType.PrimitiveTag, value)
            End If
        End Function
        Private Function EncodeCharacterString(ByVal value As String, ByVal member As AsnMemberInfo) As AsnTagInfo
            Dim stringBytes As Byte()

            ' m_CharacterEncoding is only set in the constructor, so the UTF-8 branch is the one
            ' taken. A null string makes GetBytes throw ArgumentNullException.
            Select Case m_CharacterEncoding
                Case AsnCharacterEncoding.UTF8
                    stringBytes = System.Text.Encoding.UTF8.GetBytes(value)
                    Exit Select
                Case AsnCharacterEncoding.ISO88591
                    stringBytes = System.Text.Encoding.GetEncoding(1252).GetBytes(value)
                    Exit Select
                Case AsnCharacterEncoding.ISO10646UCS2
                    stringBytes = System.Text.Encoding.BigEndianUnicode.GetBytes(value)
                    Exit Select
                Case Else
                    stringBytes = System.Text.Encoding.ASCII.GetBytes(value)
                    Exit Select
            End Select

            ' One byte longer than the text, to hold the leading character-set byte.
            Dim valueBytes As Byte() = New Byte(stringBytes.Length) {}
            ' The first data byte is the numeric value of the AsnCharacterEncoding member, and the
            ' encoded text follows it.
            valueBytes(0) = CByte(m_CharacterEncoding)
            Array.Copy(stringBytes, 0, valueBytes, 1, stringBytes.Length)

            If member IsNot Nothing AndAlso member.IsContextSpecificTagNumber Then
                Return New AsnTagInfo(member.TagNumber, AsnTagType.ContextSpecificTag, valueBytes)
            Else
                Return New AsnTagInfo(7, AsnTagType.PrimitiveTag, valueBytes)
            End If
        End Function
        Private Function EncodeBitString(ByVal value As System.Collections.ICollection, ByVal member As AsnMemberInfo) As AsnTagInfo
            Dim memberEnumInteger As Integer
            Dim byteIndex As Integer
            Dim enumIntegerMax As Integer

            ' A null bit set is replaced by an instance from the member, so the length still
            ' follows the enum.
            If value Is Nothing Then
                value = member.CreateInstance()
            End If

            Dim enumType As Type = value.GetType().GetGenericArguments(0)
            If Not enumType.IsEnum() Then
                Throw New InvalidOperationException("BitStrings must be defined as enumerated types.")
            End If

            ' The bit count is the largest enum value plus one. enumIntegerMax starts at 0, so
            ' negative values do not lower it.
            For Each enumMember As Object In [Enum].GetValues(enumType)
                If enumMember > enumIntegerMax Then
                    enumIntegerMax = enumMember
                End If
            Next

            Dim maxEnumValues As Integer = enumIntegerMax + 1
            ' One leading byte plus enough data bytes for the bits. Example: a largest value of 9
            ' gives 10 bits, 2 data bytes, 3 bytes in all.
            Dim valueBytes As Byte() = New Byte(CInt(Math.Ceiling(maxEnumValues / 8.0)) + 1 - 1) {}

            For Each memberEnum As Object In value
                memberEnumInteger = CInt(memberEnum)

                ' Bit n goes into data byte n \ 8 after the leading byte, most significant bit
                ' first. Example: 9 lands in byte 2 with mask 40.
                byteIndex = memberEnumInteger \ 8 + 1
                ' A value above the enum's largest member can fall past the sized array, and the
                ' array then grows by one byte.
                If byteIndex >= valueBytes.Length Then
                    ReDim Preserve valueBytes(valueBytes.Length)
                End If
                valueBytes(byteIndex) = valueBytes(byteIndex) Or CByte(&H80 >> (memberEnumInteger Mod 8))
            Next

            ' The number of unused trailing bits in the last data byte. Example: 10 bits leave 6
            ' unused, and a multiple of 8 leaves 0.
            valueBytes(0) = CByte((8 - (maxEnumValues Mod 8)) Mod 8)

            If member IsNot Nothing AndAlso member.IsContextSpecificTagNumber Then
                Return New AsnTagInfo(member.TagNumber, AsnTagType.ContextSpecificTag, valueBytes)
            Else
                ' BitStrings are encoded starting with a byte tag indicating the number of free trailing bits at the end of the string.
                Return New AsnTagInfo(8, AsnTagType.PrimitiveTag, valueBytes)
            End If
        End Function
        Private Function EncodeEnumerated(ByVal value As Int64, ByVal member As AsnMemberInfo) As AsnTagInfo
            ' Encoded in the same way as unsigned integers.
            Dim valueByteCount As Integer = GetMinimumIntegerByteLength(value)
            Dim valueBytes As Byte() = New Byte(valueByteCount - 1) {}
            For i As Integer = valueByteCount - 1 To 0 Step -1
                valueBytes(valueByteCount - i - 1) = CByte((value >> i * 8) And &HFF)
            Next

            If member IsNot Nothing AndAlso member.IsContextSpecificTagNumber Then
                Return New AsnTagInfo(member.TagNumber, AsnTagType.ContextSpecificTag, valueBytes)
            Else
                Return New AsnTagInfo(9, AsnTagType.PrimitiveTag, valueBytes)
            End If
        End Function
        Private Function EncodeDate(ByVal value As DateInfo, ByVal member As AsnMemberInfo) As AsnTagInfo
            Dim Data As Byte() = New Byte(3) {}
            Dim normalizedYear As Integer
            ' A year below AsnUtils.AsnBaseYear is taken as already being an offset and is written
            ' as is.
            If value.Year < AsnUtils.AsnBaseYear Then
                normalizedYear = value.Year
            Else
                normalizedYear = value.Year - AsnUtils.AsnBaseYear
            End If
            ' The year byte holds only 0 to 255.
            If normalizedYear > 255 OrElse normalizedYear < 0 Then
                ' If this happens, that means our ansBaseYear is wrong.
                Throw New ArgumentException("Unrepresentable date for ASN : " & value.ToString())
            End If

            Data(0) = CByte(normalizedYear)
            ' CByte throws OverflowException for a month or day outside 0 to 255.
            Data(1) = CByte(value.Month)
            Data(2) = CByte(value.Day)
            ' .NET numbers Sunday as 0, so it is moved to 7 to give Monday 1 through Sunday 7.
            Data(3) = CByte(If(value.DayOfWeek = DayOfWeek.Sunday, DayOfWeek.Sunday + 7, value.DayOfWeek))

            If member IsNot Nothing AndAlso member.IsContextSpecificTagNumber Then
                Return New AsnTagInfo(member.TagNumber, AsnTagType.ContextSpecificTag, Data)
            Else
                Return New AsnTagInfo(10, AsnTagType.PrimitiveTag, Data)
            End If
        End Function
        Private Function EncodeTime(ByVal value As TimeInfo, ByVal member As AsnMemberInfo) As AsnTagInfo
            Dim Data As Byte() = New Byte(3) {}
            ' One byte each, in the order hour, minute, second, hundredths. CByte throws
            ' OverflowException for any value above 255.
            Data(0) = CByte(value.Hour)
            Data(1) = CByte(value.Minute)
            Data(2) = CByte(value.[Second])
            Data(3) = CByte(value.Hundredths)

            If member IsNot Nothing AndAlso member.IsContextSpecificTagNumber Then
                Return New AsnTagInfo(member.TagNumber, AsnTagType.ContextSpecificTag, Data)
            Else
                Return New AsnTagInfo(11, AsnTagType.PrimitiveTag, Data)
            End If
        End Function
        Private Function EncodeObjectIdentifier(ByVal value As ObjectIdentifier, ByVal member As AsnMemberInfo) As AsnTagInfo
            Dim data As Byte()
            ' The object type sits in the top 10 bits and the instance in the low 22 bits, so
            ' InstanceId must stay below 2^22 or it runs into the type bits. Example: type 8 with
            ' instance 1234 gives 020004D2.
            Dim data32Bits As UInt32 = CInt(value.ObjectType) << 22 Or value.InstanceId

            data = New Byte(3) {}
            ' Most significant byte first.
            data(0) = CByte((data32Bits >> 24) And &HFF)
            data(1) = CByte((data32Bits >> 16) And &HFF)
            data(2) = CByte((data32Bits >> 8) And &HFF)
            data(3) = CByte(data32Bits And &HFF)

            If member IsNot Nothing AndAlso member.IsContextSpecificTagNumber Then
                Return New AsnTagInfo(member.TagNumber, AsnTagType.ContextSpecificTag, data)
            Else
                Return New AsnTagInfo(12, AsnTagType.PrimitiveTag, data)
            End If
        End Function
#End Region

#Region " Methods Common to both Encode and Decode sorted by type"

        ''' <summary>
        ''' Counts the bytes of the magnitude, from 1 to 4; zero still takes one byte.
        ''' </summary>
        Private Function GetMinimumIntegerByteLength(ByVal value As Int64) As Integer
            If value = 0 Then
                Return 1
            End If

            'Negative values are treated as two's complement, in the same way as positive values.
            If value < 0 Then
                ' The same as negation, so -300 is measured as 300.
                value = (Not value) + 1
            End If

            ' Any bit from 24 up gives 4, and the encoders then write only the low 4 bytes.
            If (value And &HFFFFFFFFFF000000L) > 0 Then
                Return 4
            End If
            If (value And &HFF0000L) > 0 Then
                Return 3
            End If
            If (value And &HFF00L) > 0 Then
                Return 2
            End If
            Return 1
        End Function

#End Region

    End Class

End Namespace
