' Extends the generic BCP decoder so that byte-array members tagged with an enabled
' AsnEncodedBcpMember attribute are first read as a byte array and then ASN-decoded into the
' member's declared type. All other members fall through to the base decoder.
#Region " Imports "

Imports System.IO
Imports Braretix.Network.Data.Bacnet.Asn
Imports Braretix.Network.Data.Bacnet.Encoding
Imports Braretix.Network.Data.BcpProtocol.v3
Imports Braretix.Network.Data.BcpProtocol.v3.Encoding

#End Region

Namespace BcpProtocol.Encoding

  Public Class BacnetBcpDecoder
    Inherits BcpDecoder

#Region " Methods "

#Region " Protected "

    ''' <summary>
    ''' The ASN path is taken only when all three hold: the BCP data type is ByteArray, the
    ''' attribute is present and IsAsnEncoded is True. Otherwise the base decoder reads the member.
    ''' </summary>
    Protected Overrides Sub DecodeMember(ByVal member As BcpMemberInfo, ByVal obj As Object, ByVal stream As Stream)

      Select Case member.BcpDataType

        Case BcpMemberDataType.ByteArray

          If member.IsAttributeDefined(GetType(AsnEncodedBcpMemberAttribute)) Then

            Dim asnAttribute As AsnEncodedBcpMemberAttribute = CType(member.ReflectionMember.GetCustomAttributes(GetType(AsnEncodedBcpMemberAttribute), True)(0), AsnEncodedBcpMemberAttribute)

            If asnAttribute.IsAsnEncoded Then
              member.SetValue(obj, DecodeAsnByteArray(stream, member.MemberType))
            Else

              MyBase.DecodeMember(member, obj, stream)

            End If

          Else

            MyBase.DecodeMember(member, obj, stream)

          End If


        Case Else

          MyBase.DecodeMember(member, obj, stream)

      End Select

    End Sub

    ''' <summary>
    ''' Overridable, so a subclass can change how the raw bytes become an object.
    ''' </summary>
    Protected Overridable Function DecodeAsnByteArray(ByVal stream As Stream, ByVal memberType As Type) As Object

      Dim asnBytes As Byte() = DecodeByteArray(stream)

      Return AsnDecoder.Decode(memberType, asnBytes)

    End Function

#End Region

#End Region

  End Class

End Namespace
