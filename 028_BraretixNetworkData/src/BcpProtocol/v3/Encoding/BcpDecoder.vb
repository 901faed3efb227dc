Imports System.IO
Imports System.Reflection

Imports Braretix.Shared.Tools

Namespace BcpProtocol.v3.Encoding

    ''' <summary>
    ''' Decodes a packet into the members marked with BcpMember, in ascending Order. The packet
    ''' carries no per-member tags, so member order and types have to match the sender exactly.
    ''' Bytes left after the last member are ignored.
    ''' </summary>
    Public Class BcpDecoder

        Public Function DecodeObject(ByVal objectType As System.Type, ByVal data As Byte()) As Object

            ' The type needs a parameterless constructor for Activator.CreateInstance.
            Return DecodeObject(Activator.CreateInstance(objectType), data)

        End Function

        ''' <summary>
        ''' data must not be Nothing, because data.Length is read.
        ''' </summary>
        Public Overridable Function DecodeObject(ByVal obj As Object, ByVal data() As Byte) As Object

            ' Get all the members we need to decode.
            Dim members As List(Of BcpMemberInfo) = GetMembers(obj.GetType)

            ' We use a memory stream to read data easily.
            Using packetStream As New IO.MemoryStream

                ' We write the packet data to the memory stream.
                packetStream.Write(data, 0, data.Length)

                ' We seek zero position to prepare parsing.
                packetStream.Seek(0, SeekOrigin.Begin)

                '  We decode each member in their respective order by looping in the member list.
                For Each member As BcpMemberInfo In members
                    DecodeMember(member, obj, packetStream)
                Next

                ' Return the decoded object.
                Return obj

            End Using

        End Function

        Private Function GetMembers(ByVal objectType As System.Type) As List(Of BcpMemberInfo)
            ' NonPublic is included, so private fields and properties marked with BcpMember are
            ' decoded too.
            Dim flags As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.GetField Or BindingFlags.GetProperty

            ' We use the GetMembers() function as a parameter to allow using data members as well as properties.
            Dim members As System.Reflection.MemberInfo() = objectType.GetMembers(flags)

            Dim result As New List(Of BcpMemberInfo)

            ' We list all the members indicating they are Bcp Protocol Members
            For Each member As Reflection.MemberInfo In members
                If member.IsDefined(GetType(BcpMemberAttribute), True) Then
                    result.Add(New BcpMemberInfo(member))
                End If
            Next

            ' Sort members using the custom callback
            result.Sort(AddressOf OnCompareBcpMembers)

            ' Return the result
            Return result
        End Function

        Private Function OnCompareBcpMembers(ByVal member1 As BcpMemberInfo, ByVal member2 As BcpMemberInfo) As Integer
            Return Comparer.Default.Compare(member1.Order, member2.Order)
        End Function

        ''' <summary>
        ''' A data type with no case here reads nothing from the stream and leaves the member
        ''' unchanged.
        ''' </summary>
        Protected Overridable Sub DecodeMember(ByVal member As BcpMemberInfo, ByVal obj As Object, ByVal stream As System.IO.Stream)
            ' Decodes the member in the object depending on the member data type.
            Select Case member.BcpDataType
                Case BcpMemberDataType.Integer
                    member.SetValue(obj, DecodeInteger(stream))
                Case BcpMemberDataType.IntegerArray
                    ' Only an exact List(Of Integer) gets a list. Any other member type receives
                    ' an Integer array.
                    If member.MemberType Is GetType(List(Of Integer)) Then
                        member.SetValue(obj, DecodeIntegerList(stream))
                    Else
                        member.SetValue(obj, DecodeIntegerArray(stream))
                    End If
                Case BcpMemberDataType.String
                    member.SetValue(obj, DecodeString(stream))
                Case BcpMemberDataType.Boolean
                    member.SetValue(obj, DecodeBoolean(stream))
                Case BcpMemberDataType.BooleanArray
                    If member.MemberType Is GetType(List(Of Boolean)) Then
                        member.SetValue(obj, DecodeBooleanList(stream))
                    Else
                        member.SetValue(obj, DecodeBooleanArray(stream))
                    End If
                Case BcpMemberDataType.Enumeration
                    member.SetValue(obj, DecodeEnumeration(stream))
                Case BcpMemberDataType.ByteArray
                    member.SetValue(obj, DecodeByteArray(stream))
                Case BcpMemberDataType.ByteArrayArray
                    If member.MemberType Is GetType(List(Of Byte())) Then
                        member.SetValue(obj, DecodeByteArrayList(stream))
                    Else
                        member.SetValue(obj, DecodeByteArrayArray(stream))
                    End If
                Case BcpMemberDataType.EnumerationArray
                    member.SetValue(obj, DecodeEnumerationArray(stream))
                Case BcpMemberDataType.StringArray
                    If member.MemberType Is GetType(List(Of String)) Then
                        member.SetValue(obj, DecodeStringList(stream))
                    Else
                        member.SetValue(obj, DecodeStringArray(stream))
                    End If
            End Select
        End Sub

        Protected Overridable Function DecodeBoolean(ByVal stream As System.IO.Stream) As Boolean
            Dim data(3) As Byte
            stream.Read(data, 0, 4) ' simple case: 4 bytes for an integer
            ' A boolean takes four bytes like an integer. Any nonzero value is True, for example
            ' 00 00 00 01.
            Return Convert.ToBoolean(BinaryConverter.ToInt32(data, Endianness.BigEndian))
        End Function

        Private Shared Sub ValidateLength(ByVal size As Integer, ByVal stream As System.IO.Stream)
            ' A length prefix can never announce more items than there are bytes left in the packet.
            If stream.CanSeek AndAlso size > stream.Length - stream.Position Then
                Throw New InvalidDataException("The length prefix exceeds the remaining packet data.")
            End If
        End Sub

        Protected Overridable Function DecodeBooleanList(ByVal stream As System.IO.Stream) As List(Of Boolean)
            Dim size As Integer = DecodeInteger(stream)
            ValidateLength(size, stream)
            Dim result As New List(Of Boolean)
            For i As Integer = 0 To size - 1
                result.Add(DecodeBoolean(stream))
            Next
            Return result
        End Function

        Protected Overridable Function DecodeBooleanArray(ByVal stream As System.IO.Stream) As System.Array
            Dim size As Integer = DecodeInteger(stream)
            ValidateLength(size, stream)
            ' A size of 0 gives an upper bound of -1, which is an empty array.
            Dim result(size - 1) As Boolean
            For i As Integer = 0 To size - 1
                result(i) = DecodeBoolean(stream)
            Next
            Return result

        End Function

        Protected Overridable Function DecodeInteger(ByVal stream As System.IO.Stream) As Integer
            Dim data(3) As Byte
            ' If fewer than 4 bytes remain, Read fills only part of the buffer and the rest stays
            ' zero. The value is read big-endian, so bytes 00 00 01 02 give 258.
            stream.Read(data, 0, 4) ' simple case: 4 bytes for an integer
            Return BinaryConverter.ToInt32(data, Endianness.BigEndian)
        End Function

        Protected Overridable Function DecodeIntegerList(ByVal stream As System.IO.Stream) As List(Of Integer)
            ' Array has a prefix giving its size.
            Dim size As Integer = DecodeInteger(stream)
            ValidateLength(size, stream)
            Dim result As New List(Of Integer)
            For i As Integer = 0 To size - 1
                result.Add(DecodeInteger(stream))
            Next
            Return result
        End Function

        Protected Overridable Function DecodeIntegerArray(ByVal stream As System.IO.Stream) As System.Array

            ' Array has a prefix giving its size.
            Dim size As Integer = DecodeInteger(stream)
            ValidateLength(size, stream)
            Dim result(size - 1) As Integer
            For i As Integer = 0 To size - 1
                result(i) = DecodeInteger(stream)
            Next
            Return result

        End Function

        Protected Overridable Function DecodeEnumeration(ByVal stream As System.IO.Stream) As Integer
            ' In the Bcp Protocol, an enumeration is simply an integer stored in 4 bytes.
            Dim data(3) As Byte
            stream.Read(data, 0, 4)
            Return BinaryConverter.ToInt32(data, Endianness.BigEndian)
        End Function

        Protected Overridable Function DecodeString(ByVal stream As System.IO.Stream) As String
            ' String has a prefix giving its size.
            Dim size As Integer = DecodeInteger(stream)
            ' We read the NULL bytes
            stream.ReadByte()
            ' The layout is a 4-byte length, then two skipped bytes whose value is not checked,
            ' then the string bytes. The length is checked only after the two bytes are skipped.
            stream.ReadByte()
            ValidateLength(size, stream)
            ' Read the actual string data.
            Dim data(size - 1) As Byte
            stream.Read(data, 0, size)
            ' The length counts UTF-8 bytes, not characters. "é" has a length of 2.
            Return System.Text.Encoding.UTF8.GetString(data)
        End Function

        Protected Overridable Function DecodeByteArray(ByVal stream As System.IO.Stream) As Byte()
            ' Byte arrays have a prefix giving their size.
            Dim size As Integer = DecodeInteger(stream)
            ValidateLength(size, stream)
            Dim result(size - 1) As Byte
            ' Simply read the data.
            stream.Read(result, 0, size)
            Return result
        End Function

        Protected Overridable Function DecodeEnumerationArray(ByVal stream As System.IO.Stream) As System.Array
            ' Enumeration arrays (actually integer arrays) have a prefix giving their size.
            Dim size As Integer = DecodeInteger(stream)
            ValidateLength(size, stream)
            ' The result is an Integer array, not an array of the member's enum type.
            Dim result(size - 1) As Integer
            For i As Integer = 0 To size - 1
                result(i) = DecodeEnumeration(stream)
            Next
            Return result
        End Function

        Protected Overridable Function DecodeStringArray(ByVal stream As System.IO.Stream) As System.Array
            ' String arrays have a prefix giving their size.
            Dim size As Integer = DecodeInteger(stream)
            ValidateLength(size, stream)
            Dim result(size - 1) As String
            For i As Integer = 0 To size - 1
                result(i) = DecodeString(stream)
            Next
            Return result
        End Function

        Protected Overridable Function DecodeStringList(ByVal stream As System.IO.Stream) As List(Of String)
            ' String arrays have a prefix giving their size.
            Dim size As Integer = DecodeInteger(stream)
            ValidateLength(size, stream)
            Dim result As New List(Of String)
            For i As Integer = 0 To size - 1
                result.Add(DecodeString(stream))
            Next
            Return result
        End Function

        Protected Overridable Function DecodeByteArrayArray(ByVal stream As System.IO.Stream) As System.Array
            ' Byte arrays have a prefix giving their size.
            Dim size As Integer = DecodeInteger(stream)
            ValidateLength(size, stream)
            ' Jagged array: each element is a separately length-prefixed byte array.
            Dim result(size - 1)() As Byte
            For i As Integer = 0 To size - 1
                result(i) = DecodeByteArray(stream)
            Next
            Return result
        End Function

        Protected Overridable Function DecodeByteArrayList(ByVal stream As System.IO.Stream) As List(Of Byte())
            ' Array has a prefix giving its size.
            Dim size As Integer = DecodeInteger(stream)
            ValidateLength(size, stream)
            Dim result As New List(Of Byte())
            For i As Integer = 0 To size - 1
                result.Add(DecodeByteArray(stream))
            Next
            Return result
        End Function

    End Class

End Namespace
