' Holds the ObjectReader a reading operation uses, fixed when the context is constructed.
Namespace ObjectRead

  Public Class ObjectReadingContext
    Private m_Reader As ObjectReader

    Public ReadOnly Property Reader As ObjectReader
      Get
        Return m_Reader
      End Get
    End Property

    Public Sub New(ByVal reader As ObjectReader)
      m_Reader = reader
    End Sub

  End Class

End Namespace
