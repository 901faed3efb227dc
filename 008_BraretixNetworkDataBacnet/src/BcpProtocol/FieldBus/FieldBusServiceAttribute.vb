' Marks a request class with the service number that EncodeFieldBusRequest writes at offset 12 of
' the frame header.
Namespace BcpProtocol.FieldBus

  ''' <summary>
  ''' Gives the FieldBus service that the class represent.
  ''' </summary>
  <AttributeUsage(AttributeTargets.Class, AllowMultiple:=False)> _
  Public NotInheritable Class FieldBusServiceAttribute
    Inherits Attribute

#Region " Attributes "

    Private m_FieldBusService As Integer

#End Region

#Region " Properties "

    Public ReadOnly Property FieldBusService() As Integer
      Get
        Return m_FieldBusService
      End Get
    End Property

#End Region

#Region " Constructor "

    ''' <summary>
    ''' A class carries at most one of these attributes, and the value is not checked for range.
    ''' </summary>
    Public Sub New(ByVal fieldBusService As Integer)
      m_FieldBusService = fieldBusService
    End Sub

#End Region

  End Class

End Namespace
