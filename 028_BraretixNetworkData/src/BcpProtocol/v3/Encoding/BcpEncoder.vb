' Serializes an object into a flat big-endian byte sequence. It reflects over the object's fields
' and properties that carry BcpMemberAttribute, sorts them by their Order value and writes each
' one in turn to a memory stream. BcpMemberInfo decides each member's wire category, and
' EncodeMember dispatches on that category to one overridable writer per kind. Scalars take four
' bytes, and strings carry a 32-bit length and a 16-bit length before their UTF-8 bytes. Every
' collection is prefixed with a 32-bit element count, and a collection that is Nothing is written
' as count zero.
Imports System.Collections.Generic
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Text

Imports Braretix.Shared
Imports Braretix.Shared.Tools

Namespace BcpProtocol.v3.Encoding
    Public Class BcpEncoder
        Public Overridable Function EncodeObject(ByVal obj As Object) As Byte()
            Dim memberInfos As List(Of BcpMemberInfo)
            Dim buffer As Byte()

            memberInfos = GetMembers(obj)
            Using memoryStream As MemoryStream = New MemoryStream()
                For Each member In memberInfos
                    EncodeMember(member, obj, memoryStream)
                Next
                ' Setting Capacity to Length reallocates the internal buffer to exactly the
                ' written size, so GetBuffer returns just the encoded bytes with no trailing
                ' unused space. An object with no marked members yields an empty array.
                memoryStream.Capacity = CType(memoryStream.Length, Integer)
                buffer = memoryStream.GetBuffer
            End Using
            Return buffer
        End Function

        Private Function GetMembers(ByVal obj As Object) As List(Of BcpMemberInfo)
            ' Both public and non-public instance members are searched, but only those carrying
            ' BcpMemberAttribute are kept below.
            Dim reflectionmemberArr As System.Reflection.MemberInfo() = obj.GetType.GetMembers(CType(System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.GetField Or System.Reflection.BindingFlags.GetProperty, System.Reflection.BindingFlags))
            Dim bcpmemberList As New List(Of BcpMemberInfo)

            For Each reflectionmember In reflectionmemberArr
                If (reflectionmember.IsDefined(GetType(BcpMemberAttribute), True)) Then
                    Dim bcpmember As BcpMemberInfo = New BcpMemberInfo(reflectionmember)
                    bcpmemberList.Add(bcpmember)
                End If
            Next
            ' Members are written in ascending Order. List.Sort is not stable, so two members with
            ' the same Order may come out in either sequence.
            bcpmemberList.Sort(AddressOf OnCompareBcpMembers)
            Return bcpmemberList
        End Function

        Private Function OnCompareBcpMembers(ByVal member1 As BcpMemberInfo, ByVal member2 As BcpMemberInfo) As Integer
            Return System.Collections.Comparer.Default.Compare(member1.Order, member2.Order)
        End Function

        Protected Overridable Sub EncodeMember(ByVal member As BcpMemberInfo, ByVal obj As Object, ByVal stream As Stream)
            ' Each value is read through BcpMemberInfo.GetValue and then cast to what the chosen
            ' writer expects. Enumeration values are unboxed to Integer.
            Select Case member.BcpDataType
                Case BcpMemberDataType.Integer
                    EncodeInteger(CType(member.GetValue(obj), Integer), stream)
                Case BcpMemberDataType.String
                    EncodeString(CType(member.GetValue(obj), String), stream)
                Case BcpMemberDataType.Boolean
                    EncodeBoolean(CType(member.GetValue(obj), Boolean), stream)
                Case BcpMemberDataType.Enumeration
                    EncodeEnumeration(CType(member.GetValue(obj), Integer), stream)
                Case BcpMemberDataType.ByteArray
                    EncodeByteArray(CType(member.GetValue(obj), Array), stream)
                Case BcpMemberDataType.ByteArrayArray
                    EncodeByteArrayArray(CType(member.GetValue(obj), ICollection), stream)
                Case BcpMemberDataType.EnumerationArray
                    EncodeEnumerationArray(CType(member.GetValue(obj), ICollection), stream)
                Case BcpMemberDataType.StringArray
                    EncodeStringArray(CType(member.GetValue(obj), ICollection), stream)
                Case BcpMemberDataType.IntegerArray
                    EncodeIntegerArray(CType(member.GetValue(obj), ICollection), stream)
                Case BcpMemberDataType.BooleanArray
                    EncodeBooleanArray(CType(member.GetValue(obj), ICollection), stream)
            End Select
        End Sub

        Protected Overridable Sub EncodeBoolean(ByVal value As Boolean, ByVal stream As Stream)
            Dim payloadBuffer As Byte()
            Dim intValue As Integer

            ' True becomes 1 and False becomes 0, so a Boolean goes out as the four bytes 00 00 00
            ' 01 or 00 00 00 00.
            intValue = Convert.ToInt32(value)
            payloadBuffer = BinaryConverter.GetBytes(intValue, Endianness.BigEndian)
            stream.Write(payloadBuffer, 0, 4)
        End Sub

        Protected Overridable Sub EncodeBooleanArray(ByVal value As ICollection, ByVal stream As Stream)
            Dim singleValue As Boolean

            ' On the wire, a missing collection looks the same as an empty one: both become a
            ' single zero count. The other collection writers below follow the same rule.
            If (value Is Nothing) Then
                Me.EncodeInteger(0, stream)
                Return
            End If
            Me.EncodeInteger(value.Count, stream)
            For Each tmp As Object In value
                singleValue = CBool(tmp)
                Me.EncodeBoolean(singleValue, stream)
            Next tmp
        End Sub

        Protected Overridable Sub EncodeInteger(ByVal value As Integer, ByVal stream As Stream)
            Dim payloadBuffer As Byte()

            ' The value is written most significant byte first, so 258 becomes 00 00 01 02.
            payloadBuffer = BinaryConverter.GetBytes(value, Endianness.BigEndian)
            stream.Write(payloadBuffer, 0, 4)
        End Sub

        Protected Overridable Sub EncodeIntegerArray(ByVal value As ICollection, ByVal stream As Stream)
            Dim singleValue As Integer

            If (value Is Nothing) Then
                Me.EncodeInteger(0, stream)
                Return
            End If
            Me.EncodeInteger(value.Count, stream)
            For Each tmp As Object In value
                singleValue = CInt(tmp)
                Me.EncodeInteger(singleValue, stream)
            Next tmp
        End Sub

        Protected Overridable Sub EncodeEnumeration(ByVal value As Integer, ByVal stream As Stream)
            Dim payloadBuffer As Byte()

            ' Enumerations use the integer layout, so an enum value of 3 is written as 00 00 00
            ' 03.
            payloadBuffer = BinaryConverter.GetBytes(value, Endianness.BigEndian)
            stream.Write(payloadBuffer, 0, 4)
        End Sub

        Protected Overridable Sub EncodeString(ByVal value As String, ByVal stream As Stream)
            Dim utf8Array As Byte()
            Dim payloadBuffer As Byte()
            Dim shortlength As Short

            ' Nothing and the empty string both write only a four-byte zero, without the 16-bit
            ' length that non-empty strings carry.
            If (String.IsNullOrEmpty(value)) Then
                EncodeInteger(0, stream)
            Else
                utf8Array = System.Text.Encoding.UTF8.GetBytes(value)

                'Write length of the string (32bits)
                Me.EncodeInteger(utf8Array.Length, stream)

                'Write length of the string (16bits)
                shortlength = CShort(utf8Array.Length)
                ' The length is repeated as a 16-bit value, and CShort throws an OverflowException
                ' when the UTF-8 form exceeds 32767 bytes. For example, "héllo" is 6 UTF-8 bytes,
                ' so it is written as 00 00 00 06, then 00 06, then the 6 bytes, 12 bytes in all.
                payloadBuffer = BinaryConverter.GetBytes(shortlength, Endianness.BigEndian)
                stream.Write(payloadBuffer, 0, 2)

                stream.Write(utf8Array, 0, utf8Array.Length)
            End If
        End Sub

        Protected Overridable Sub EncodeByteArray(ByVal value As Array, ByVal stream As Stream)
            If (value Is Nothing) Then
                EncodeInteger(0, stream)
            Else
                EncodeInteger(value.Length, stream)
                ' The Array argument must hold a Byte array, because the cast to Byte() fails for
                ' any other element type.
                stream.Write(CType(value, Byte()), 0, value.Length)
            End If
        End Sub

        Protected Overridable Sub EncodeByteArrayArray(ByVal value As ICollection, ByVal stream As Stream)
            Dim singleValue As Array

            If (value Is Nothing) Then
                Me.EncodeInteger(0, stream)
                Return
            End If
            Me.EncodeInteger(value.Count, stream)
            ' Each element gets its own 32-bit length prefix, so a reader sees the count, then a
            ' length and the bytes for each element.
            For Each tmp As Object In value
                singleValue = CType(tmp, Array)
                Me.EncodeByteArray(singleValue, stream)
            Next tmp
        End Sub

        Protected Overridable Sub EncodeEnumerationArray(ByVal value As ICollection, ByVal stream As Stream)
            Dim singleValue As Object

            If (value Is Nothing) Then
                Me.EncodeInteger(0, stream)
                Return
            End If
            Me.EncodeInteger(value.Count, stream)
            For Each tmp As Object In value
                singleValue = CObj(tmp)
                ' Convert.ToInt32 accepts boxed enum values from either an array or a List(Of T)
                ' and writes each one as a plain 32-bit integer.
                Me.EncodeEnumeration(Convert.ToInt32(singleValue), stream)
            Next tmp
        End Sub

        Protected Overridable Sub EncodeStringArray(ByVal value As ICollection, ByVal stream As Stream)
            Dim singleValue As String

            If (value Is Nothing) Then
                Me.EncodeInteger(0, stream)
                Return
            End If
            Me.EncodeInteger(value.Count, stream)
            For Each tmp As Object In value
                ' Each element uses the full string layout, so an empty or Nothing element still
                ' takes four bytes.
                singleValue = CStr(tmp)
                Me.EncodeString(singleValue, stream)
            Next tmp
        End Sub
    End Class
End Namespace
