' Marks a request class with the PDU type that EncodeFieldBusRequest writes at offset 8 of the
' frame header; without this attribute, encoding throws.
#Region " Imports "

Imports Braretix.Network.Data.BcpProtocol.v3.FieldBus

#End Region

Namespace BcpProtocol.FieldBus

  ''' <summary>
  ''' Gives the PDU type that the class represent.
  ''' </summary>
  <AttributeUsage(AttributeTargets.Class, AllowMultiple:=False)> _
  Public NotInheritable Class PduTypeAttribute
    Inherits Attribute

#Region " Attributes "

    Private m_PduType As PduType

#End Region

#Region " Properties "

    Public ReadOnly Property PduType() As PduType
      Get
        Return m_PduType
      End Get
    End Property

#End Region

#Region " Constructor "

    ''' <summary>
    ''' A class carries at most one of these attributes, so the encoder reads element 0.
    ''' </summary>
    Public Sub New(ByVal pduType As PduType)
      m_PduType = pduType
    End Sub

#End Region

  End Class

End Namespace
