' Serializes an object to bytes using the same member list the decoder uses, appending Integer,
' Short, ASCII String and Raw values in list order and nested messages through a sub-encoder.
' Encoding also writes back into the object: an Integer or Short member named as another member's
' ByteSizeMemberName is set to that member's count or length, and a collection's count member is
' set to its element count. Encode makes two passes for this reason: the first pass refreshes
' those fields, then the buffer is cleared and the second pass emits bytes that carry the
' refreshed values.
Option Explicit On
Option Strict On

Imports System.Reflection
Imports Braretix.Shared.Tools

Namespace Lon.AX.Protocol.v2

    Public Class MessageEncoder

        Private m_Data As Byte()
        ''' <summary>
        ''' This growable buffer fills during a pass; Data is a fixed array copied from it at the
        ''' end.
        ''' </summary>
        Private m_EncodingBytes As List(Of Byte)
        Private m_MembersToEncode As List(Of DecodeMemberInfo)
        Private m_ObjectToEncode As Object

        Public ReadOnly Property Data As Byte()
            Get
                Return m_Data
            End Get
        End Property

        ''' <summary>
        ''' Returns zero before any Encode call.
        ''' </summary>
        Public ReadOnly Property NumberOfBytesEncoded As Integer
            Get
                If m_Data Is Nothing Then
                    Return 0
                End If
                Return Me.m_Data.Length
            End Get
        End Property

        Public ReadOnly Property ObjectToEncode As Object
            Get
                Return m_ObjectToEncode
            End Get
        End Property

        Public Sub New()

            m_EncodingBytes = New List(Of Byte)
            m_MembersToEncode = New List(Of DecodeMemberInfo)

        End Sub

        Public Sub Encode(objectToEncode As Object)

            Me.m_ObjectToEncode = objectToEncode
            If objectToEncode Is Nothing Then
                Throw New ArgumentNullException("objectToEncode")

            End If

            ' Determine how to encode the object
            Me.m_MembersToEncode = MessageInfoDictionary.GetInfo(objectToEncode.GetType)

            For Each encodeMember As DecodeMemberInfo In Me.m_MembersToEncode
                If encodeMember.IsCollection Then
                    Me.EncodeCollectionMember(encodeMember)
                Else
                    Me.EncodeMember(encodeMember)

                End If

            Next

            ' For example, a count Integer listed before its collection is written with the old
            ' count in the first pass, because EncodeCollectionMember only updates it afterwards;
            ' the second pass writes the updated count.
            m_EncodingBytes.Clear()
            For Each encodeMember As DecodeMemberInfo In Me.m_MembersToEncode
                If encodeMember.IsCollection Then
                    Me.EncodeCollectionMember(encodeMember)
                Else
                    Me.EncodeMember(encodeMember)

                End If

            Next

            ' Export the bytebuffer to a static array
            Me.m_Data = Me.m_EncodingBytes.ToArray

        End Sub


        Private Sub EncodeMember(member As DecodeMemberInfo)

            Select Case member.DecodeInfo.DataType
                Case TransactionDataType.Integer
                    Me.EncodeInteger(member)

                Case TransactionDataType.Short
                    Me.EncodeShort(member)

                Case TransactionDataType.String
                    Me.EncodeString(member)

                Case TransactionDataType.Raw
                    Me.EncodeRaw(member)

            End Select

        End Sub


        Private Sub EncodeInteger(member As DecodeMemberInfo)

            Dim integerBytes As Byte()

            ' Update the byte size field if it is specified
            Dim byteSizeMember As DecodeMemberInfo = Me.GetMemberForByteSizeMemberName(member.MemberInfo.Name)
            ' Finds the member whose ByteSizeMemberName names this one, that is, the String, Raw
            ' or list whose size this value holds. Byte arrays are ICollection, so Raw gives its
            ' byte length; a String gives its character count, which equals its ASCII byte count.
            ' A value of any other type leaves this field unchanged.
            If byteSizeMember IsNot Nothing Then
                Dim memberValue As Object = byteSizeMember.GetValue(m_ObjectToEncode)
                If TypeOf (memberValue) Is ICollection Then
                    member.SetValue(m_ObjectToEncode, CType(memberValue, ICollection).Count)
                ElseIf TypeOf (memberValue) Is String Then
                    member.SetValue(m_ObjectToEncode, CStr(memberValue).Length)
                ElseIf memberValue Is Nothing Then
                    member.SetValue(m_ObjectToEncode, 0)
                End If

            End If

            ' Convert the integer to a byte()
            integerBytes = BinaryConverter.GetBytes(CInt(member.GetValue(m_ObjectToEncode)))

            ' Add the bytes to the encoder
            Me.m_EncodingBytes.AddRange(integerBytes)

        End Sub

        Private Sub EncodeShort(member As DecodeMemberInfo)

            Dim shortBytes As Byte()

            ' Update the byte size field if it is specified
            Dim byteSizeMember As DecodeMemberInfo = Me.GetMemberForByteSizeMemberName(member.MemberInfo.Name)
            ' Uses the same size refresh as EncodeInteger; a value that does not fit in a Short
            ' makes the CShort below throw OverflowException.
            If byteSizeMember IsNot Nothing Then
                Dim memberValue As Object = byteSizeMember.GetValue(m_ObjectToEncode)
                If TypeOf (memberValue) Is ICollection Then
                    member.SetValue(m_ObjectToEncode, CType(memberValue, ICollection).Count)
                ElseIf TypeOf (memberValue) Is String Then
                    member.SetValue(m_ObjectToEncode, CStr(memberValue).Length)
                ElseIf memberValue Is Nothing Then
                    member.SetValue(m_ObjectToEncode, 0)
                End If

            End If

            ' Convert the short to a byte()
            shortBytes = BinaryConverter.GetBytes(CShort(member.GetValue(m_ObjectToEncode)))

            ' Add the bytes to the encoder
            Me.m_EncodingBytes.AddRange(shortBytes)

        End Sub

        Private Sub EncodeString(member As DecodeMemberInfo)

            Dim stringBytes As Byte()

            ' Convert the string to a byte()
            Dim stringObject As String = CStr(member.GetValue(m_ObjectToEncode))
            ' Nothing is written as zero bytes, which matches the size of 0 that the size member
            ' receives.
            If stringObject Is Nothing Then
                stringObject = String.Empty

            End If
            ' Characters outside ASCII become '?'.
            stringBytes = System.Text.Encoding.ASCII.GetBytes(stringObject)

            ' Add the bytes to the encoder
            Me.m_EncodingBytes.AddRange(stringBytes)

        End Sub

        Private Sub EncodeRaw(member As DecodeMemberInfo)

            Dim rawBytes As Byte()

            ' Get the byte()
            rawBytes = CType(member.GetValue(m_ObjectToEncode), Byte())
            ' Nothing is written as an empty payload.
            If rawBytes Is Nothing Then
                rawBytes = New Byte() {}

            End If

            ' Add the bytes to the encoder
            Me.m_EncodingBytes.AddRange(rawBytes)

        End Sub

        Private Sub EncodeCollectionMember(member As DecodeMemberInfo)

            Dim subEncoder As New MessageEncoder

            Dim collection As IList = CType(member.GetValue(m_ObjectToEncode), IList)

            ' Each element is encoded as its own message, and the results are concatenated with no
            ' separators and no ByteOffset padding.
            For Each element As Object In collection
                subEncoder.Encode(element)
                Me.m_EncodingBytes.AddRange(subEncoder.Data)

            Next

            If Not String.IsNullOrEmpty(CType(member.DecodeInfo, DecodableCollectionAttribute).NumberOfElementsMemberName) Then
                Dim numberOfElementsMember As DecodeMemberInfo = Me.GetMember(CType(member.DecodeInfo, DecodableCollectionAttribute).NumberOfElementsMemberName)
                ' The count is set only after the elements are written, which is why Encode needs
                ' its second pass when the count member comes earlier.
                numberOfElementsMember.SetValue(m_ObjectToEncode, collection.Count)

            End If

        End Sub

        ''' <summary>
        ''' Names are matched case-insensitively, and Nothing is returned when no member matches.
        ''' </summary>
        Private Function GetMember(memberName As String) As DecodeMemberInfo

            For Each decodeMemberInfo As DecodeMemberInfo In Me.m_MembersToEncode
                If String.Equals(memberName, decodeMemberInfo.MemberInfo.Name, StringComparison.InvariantCultureIgnoreCase) Then
                    Return decodeMemberInfo
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Returns the first member in list order whose size member name matches, ignoring case.
        ''' </summary>
        Private Function GetMemberForByteSizeMemberName(byteSizeMemberName As String) As DecodeMemberInfo

            For Each decodeMemberInfo As DecodeMemberInfo In Me.m_MembersToEncode
                If String.Equals(decodeMemberInfo.DecodeInfo.ByteSizeMemberName, byteSizeMemberName, StringComparison.InvariantCultureIgnoreCase) Then
                    Return decodeMemberInfo
                End If
            Next
            Return Nothing
        End Function

    End Class

End Namespace
