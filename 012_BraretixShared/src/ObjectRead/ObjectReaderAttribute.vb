Namespace ObjectRead
  ''' <summary>
  ''' Base class for attributes specifying composite object Read adapter of a type.
  ''' </summary>
  ''' <remarks></remarks>
  Public MustInherit Class ObjectReaderAttribute
    Inherits Attribute

#Region "Members"

    Private m_ReaderType As Type

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Constructor.  Allows instantiation of derived classes only.
    ''' </summary>
    Public Sub New(readerType As Type)
      ' Nothing is allowed and means no reader, as HasReader reports; any other type must derive
      ' from ObjectReader.
      If readerType IsNot Nothing AndAlso Not GetType(ObjectReader).IsAssignableFrom(readerType) Then
        Throw New ArgumentException(String.Format("{0} does not inherit from {1}", readerType.FullName, GetType(ObjectReader).Name), NameOf(readerType))
      End If

      ' So ReaderType is always Nothing or an ObjectReader type.
      Me.m_ReaderType = readerType
    End Sub

#End Region

    ''' <summary>
    ''' Gets the type specified by the reader attribute.
    ''' </summary>
    Public ReadOnly Property ReaderType As Type
      Get
        Return Me.m_ReaderType
      End Get
    End Property

    ''' <summary>
    ''' Checks if valid reader type is specified.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property HasReader As Boolean
      Get
        ' False only for an attribute built with Nothing.
        Return Me.m_ReaderType IsNot Nothing
      End Get
    End Property

  End Class

End Namespace
