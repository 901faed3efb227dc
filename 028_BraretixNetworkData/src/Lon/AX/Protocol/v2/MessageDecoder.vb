' Fills an object's fields and properties from a byte array, using the member list that
' MessageInfoDictionary returns for the object's type and reading members in that order from a
' running byte index. Integer and Short values are also stored by member name in m_MemberValues,
' so later String, Raw and collection members can look up their length or element count.
' Collections are decoded one element at a time by a nested MessageDecoder, whose
' NumberOfBytesDecoded tells the parent how far to advance. A size or count member must therefore
' come before the member that uses it in that list.
Option Explicit On
Option Strict On

Imports System.Reflection
Imports Braretix.Shared.Tools

Namespace Lon.AX.Protocol.v2

    Public Class MessageDecoder

        Private m_Data As Byte()
        ''' <summary>
        ''' This is an absolute index into m_Data, not an offset from the start index.
        ''' </summary>
        Private m_CurrentByteIndex As Integer
        Private m_StartIndex As Integer
        Private m_MembersToDecode As List(Of DecodeMemberInfo)
        ''' <summary>
        ''' Keys are compared case-sensitively, and values are the raw decoded integers, not the
        ''' enum or converted values set on the object; entries are added or overwritten but never
        ''' removed.
        ''' </summary>
        Private m_MemberValues As Hashtable
        Private m_ObjectToDecode As Object

        Public ReadOnly Property Data As Byte()
            Get
                Return m_Data
            End Get
        End Property

        ''' <summary>
        ''' Gives the bytes consumed by the last Decode; for example, a start of 10 and a final
        ''' index of 28 gives 18.
        ''' </summary>
        Public ReadOnly Property NumberOfBytesDecoded As Integer
            Get
                Return Me.m_CurrentByteIndex - Me.m_StartIndex
            End Get
        End Property

        Public ReadOnly Property ObjectToDecode As Object
            Get
                Return m_ObjectToDecode
            End Get
        End Property

        Public Sub New()

            m_MembersToDecode = New List(Of DecodeMemberInfo)
            m_MemberValues = New Hashtable

        End Sub

        Public Sub Decode(objectToDecode As Object, data As Byte())

            Me.Decode(objectToDecode, data, 0)

        End Sub


        ''' <summary>
        ''' The start index lets a parent decoder decode a nested message in place inside its own
        ''' buffer.
        ''' </summary>
        Public Sub Decode(objectToDecode As Object, data As Byte(), startIndex As Integer)

            Me.m_Data = data
            Me.m_ObjectToDecode = objectToDecode
            Me.m_StartIndex = startIndex
            If objectToDecode Is Nothing Then
                Throw New ArgumentNullException("objectToDecode")

            End If

            ' Determine how to decode the object
            Me.m_MembersToDecode = MessageInfoDictionary.GetInfo(objectToDecode.GetType)

            ' Initialize the indexes
            Me.m_CurrentByteIndex = startIndex

            ' Decode each member
            For Each decodeMember As DecodeMemberInfo In Me.m_MembersToDecode
                ' Collection attributes are checked first, because their DataType is Unknown.
                If decodeMember.IsCollection Then
                    Me.DecodeCollectionMember(decodeMember)
                Else
                    Me.DecodeMember(decodeMember)

                End If

            Next

        End Sub

        Private Sub DecodeMember(member As DecodeMemberInfo)

            ' A data type with no case here, such as Unknown, consumes no bytes and leaves the
            ' member unchanged.
            Select Case member.DecodeInfo.DataType
                Case TransactionDataType.Integer
                    Me.DecodeInteger(member)

                Case TransactionDataType.Short
                    Me.DecodeShort(member)

                Case TransactionDataType.String
                    Me.DecodeString(member)

                Case TransactionDataType.Raw
                    Me.DecodeRaw(member)

            End Select

        End Sub


        Private Sub DecodeInteger(member As DecodeMemberInfo)

            ' Requires four bytes to remain: with 10 bytes of data, index 6 reads bytes 6 to 9,
            ' while index 7 throws.
            If m_CurrentByteIndex > m_Data.Length - 4 Then
                Throw New DecoderException("The data is not long enough to decode the member """ & member.MemberInfo.Name & """ on type """ & member.MemberInfo.DeclaringType.Name & """.")

            End If

            ' Bytes are read in the machine's native byte order.
            Dim integerValue As Integer = BinaryConverter.ToInt32(m_Data, m_CurrentByteIndex, If(BitConverter.IsLittleEndian, Endianness.LittleEndian, Endianness.BigEndian))
            Me.m_CurrentByteIndex += 4

            ' Set the value on the member
            If member.MemberType.IsEnum Then
                ' Enum.ToObject is used for enums because Convert.ChangeType does not convert to
                ' enum types; ChangeType throws OverflowException when the target type is too
                ' narrow, for example 300 into a Byte.
                member.SetValue(m_ObjectToDecode, [Enum].ToObject(member.MemberType, integerValue))

            Else
                member.SetValue(m_ObjectToDecode, Convert.ChangeType(integerValue, member.MemberType))

            End If
            ' Save the value of the member which might be used later
            m_MemberValues(member.MemberInfo.Name) = integerValue

        End Sub

        Private Sub DecodeShort(member As DecodeMemberInfo)

            If m_CurrentByteIndex > m_Data.Length - 2 Then
                Throw New DecoderException("The data is not long enough to decode the member """ & member.MemberInfo.Name & """ on type """ & member.MemberInfo.DeclaringType.Name & """.")

            End If

            ' The Int16 is widened into an Integer, so a negative short stays negative here and in
            ' m_MemberValues.
            Dim shortValue As Integer = BinaryConverter.ToInt16(m_Data, m_CurrentByteIndex, If(BitConverter.IsLittleEndian, Endianness.LittleEndian, Endianness.BigEndian))
            Me.m_CurrentByteIndex += 2

            ' Set the value on the member
            If member.MemberType.IsEnum Then
                member.SetValue(m_ObjectToDecode, [Enum].ToObject(member.MemberType, shortValue))

            Else
                member.SetValue(m_ObjectToDecode, Convert.ChangeType(shortValue, member.MemberType))

            End If
            ' Save the value of the member which might be used later
            m_MemberValues(member.MemberInfo.Name) = shortValue

        End Sub

        Private Sub DecodeString(member As DecodeMemberInfo)

            ' Ensure the String has a ByteSizeMemberName specified
            If String.IsNullOrEmpty(member.DecodeInfo.ByteSizeMemberName) Then
                Throw New DecoderException("The member " & member.MemberInfo.Name & " specifies a String data type but the ByteSizeMemberName is not specified.")

            End If

            ' Get the value of the field which holds the size of the AsciiString
            Dim byteSize As Integer = CInt(GetMemberValue(member.DecodeInfo.ByteSizeMemberName))

            ' The size comes from an Integer or Short decoded earlier, and GetMemberValue throws
            ' if that value is missing; for example, a size of 5 at index 12 needs at least 17
            ' bytes of data.
            If Me.m_CurrentByteIndex > m_Data.Length - byteSize Then
                Throw New DecoderException("The data is not long enough to decode the member """ & member.MemberInfo.Name & """ on type """ & member.MemberInfo.DeclaringType.Name & """.")

            End If

            ' Read the String
            Dim buffer As Byte() = New Byte(byteSize - 1) {}
            Array.Copy(m_Data, m_CurrentByteIndex, buffer, 0, byteSize)
            ' ASCII decoding turns bytes above 127 into '?'.
            member.SetValue(m_ObjectToDecode, System.Text.Encoding.ASCII.GetString(buffer))
            m_CurrentByteIndex += byteSize

        End Sub

        ''' <summary>
        ''' Uses the same size rules as DecodeString, and the copied bytes are stored unchanged.
        ''' </summary>
        Private Sub DecodeRaw(member As DecodeMemberInfo)

            ' Ensure the Raw byte() has a ByteSizeMemberName specified
            If String.IsNullOrEmpty(member.DecodeInfo.ByteSizeMemberName) Then
                Throw New DecoderException("The member " & member.MemberInfo.Name & " specifies a Raw data type but the ByteSizeMemberName is not specified.")

            End If

            ' Get the value of the field which holds the size of the raw data
            Dim byteSize As Integer = CInt(GetMemberValue(member.DecodeInfo.ByteSizeMemberName))

            If Me.m_CurrentByteIndex > m_Data.Length - byteSize Then
                Throw New DecoderException("The data is not long enough to decode the member """ & member.MemberInfo.Name & """ on type """ & member.MemberInfo.DeclaringType.Name & """.")

            End If

            ' Read the bytes
            Dim buffer As Byte() = New Byte(byteSize - 1) {}
            Array.Copy(m_Data, m_CurrentByteIndex, buffer, 0, byteSize)
            member.SetValue(m_ObjectToDecode, buffer)
            m_CurrentByteIndex += byteSize

        End Sub

        ''' <summary>
        ''' The member must already hold a non-null IList; it is cleared first, so decoding replaces
        ''' its contents rather than appending.
        ''' </summary>
        Private Sub DecodeCollectionMember(member As DecodeMemberInfo)

            Dim subDecoder As New MessageDecoder
            Dim numberberOfElements As Integer

            Dim collection As IList = CType(member.GetValue(m_ObjectToDecode), IList)
            collection.Clear()

            ' The CType is valid because IsCollection has already confirmed the attribute's type.
            If Not String.IsNullOrEmpty(CType(member.DecodeInfo, DecodableCollectionAttribute).NumberOfElementsMemberName) Then
                ' The collection is a static array. Read the number of elements.
                numberberOfElements = CInt(Me.GetMemberValue(CType(member.DecodeInfo, DecodableCollectionAttribute).NumberOfElementsMemberName))
                For index As Integer = 0 To numberberOfElements - 1
                    ' For example, a count of 3, a ByteOffset of 2 and 6-byte elements consume 3 *
                    ' (2 + 6) = 24 bytes.
                    Me.m_CurrentByteIndex += CType(member.DecodeInfo, DecodableCollectionAttribute).ByteOffset
                    Me.DecodeCollectionElement(member, collection, subDecoder)
                Next

            Else
                ' The collection is a variable length array, read until there are no more bytes
                Do While Me.m_CurrentByteIndex < Me.m_Data.Length
                    ' Without a count member, elements are read until the index reaches the end of
                    ' the data.
                    Me.m_CurrentByteIndex += CType(member.DecodeInfo, DecodableCollectionAttribute).ByteOffset
                    Me.DecodeCollectionElement(member, collection, subDecoder)
                Loop

            End If

        End Sub

        ''' <summary>
        ''' One sub-decoder is reused for every element, and each Decode call resets its index to
        ''' the parent's current position. Activator.CreateInstance needs MessageInfoType to have a
        ''' public parameterless constructor.
        ''' </summary>
        Private Sub DecodeCollectionElement(member As DecodeMemberInfo, collection As IList, subDecoder As MessageDecoder)

            ' Create the element
            Dim newElement As Object = Activator.CreateInstance(CType(member.DecodeInfo, DecodableCollectionAttribute).MessageInfoType)
            ' Decode the element at the current byte index
            subDecoder.Decode(newElement, m_Data, Me.m_CurrentByteIndex)

            ' Add the new element to the list
            collection.Add(newElement)

            ' Increment the current byte index
            Me.m_CurrentByteIndex += subDecoder.NumberOfBytesDecoded

        End Sub


        ''' <summary>
        ''' Only m_MemberValues is searched, so only Integer and Short members can serve as sizes or
        ''' counts.
        ''' </summary>
        Private Function GetMemberValue(memberName As String) As Object

            If Not Me.m_MemberValues.ContainsKey(memberName) Then
                Throw New DecoderException("Unable to find the member """ & memberName & """ on type """ & m_ObjectToDecode.GetType.Name & """.")

            End If

            Return m_MemberValues.Item(memberName)

        End Function

    End Class

End Namespace
