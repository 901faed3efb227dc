' Mirrors BacnetBcpDecoder on the sending side. Byte-array members tagged as ASN-encoded have
' their value ASN-encoded and written as a byte array, while all other members use the base
' encoder.
#Region " Imports "

Imports System.IO
Imports Braretix.Network.Data.Bacnet.Asn
Imports Braretix.Network.Data.Bacnet.Encoding
Imports Braretix.Network.Data.BcpProtocol.v3
Imports Braretix.Network.Data.BcpProtocol.v3.Encoding

#End Region

Namespace BcpProtocol.Encoding

  Public Class BacnetBcpEncoder
    Inherits BcpEncoder

#Region " Methods "

#Region " Protected "

    ''' <summary>
    ''' Applies the same three conditions as the decoder; if the two tests differed, a member
    ''' written one way would be read the other way.
    ''' </summary>
    Protected Overrides Sub EncodeMember(ByVal member As BcpMemberInfo, ByVal obj As Object, ByVal stream As Stream)

      Select Case member.BcpDataType

        Case BcpMemberDataType.ByteArray

          If member.IsAttributeDefined(GetType(AsnEncodedBcpMemberAttribute)) Then

            Dim asnAttribute As AsnEncodedBcpMemberAttribute = CType(member.ReflectionMember.GetCustomAttributes(GetType(AsnEncodedBcpMemberAttribute), True)(0), AsnEncodedBcpMemberAttribute)

            If asnAttribute.IsAsnEncoded Then
              Me.EncodeAsnByteArray(member.GetValue(obj), stream)
            Else
              MyBase.EncodeMember(member, obj, stream)
            End If

          Else
            MyBase.EncodeMember(member, obj, stream)
          End If

        Case Else

          MyBase.EncodeMember(member, obj, stream)

      End Select

    End Sub

    ''' <summary>
    ''' The value arrives as an object, so it can be a service request object rather than a Byte().
    ''' </summary>
    Protected Overridable Sub EncodeAsnByteArray(ByVal value As Object, ByVal stream As Stream)

      Dim asnBytes As Byte() = AsnEncoder.Encode(value)

      Me.EncodeByteArray(asnBytes, stream)

    End Sub

#End Region

#End Region

  End Class

End Namespace
