' Base attribute that names an ObjectWriter type for the type it decorates. The constructor checks
' the writer type, so the only values stored are Nothing or a type derived from ObjectWriter.
Namespace ObjectWrite
    ''' <summary>
    ''' Represents an attribute contributing to the selection of an object writer for an object type.
    ''' </summary>
    Public MustInherit Class ObjectWriterAttribute
        Inherits Attribute

        Private m_WriterType As Type

        Public ReadOnly Property WriterType As Type
            Get
                Return m_WriterType
            End Get
        End Property

        Public ReadOnly Property HasWriter As Boolean
            Get
                Return m_WriterType IsNot Nothing
            End Get
        End Property

        Public Sub New(writerType As Type)
            MyBase.New()

            ' A null writerType passes this check and is stored. HasWriter is then False, and the
            ' resolver's lookups skip that attribute.
            If writerType IsNot Nothing AndAlso Not GetType(ObjectWriter).IsAssignableFrom(writerType) Then
                Throw New ArgumentException(String.Format("{0} does not inherit from {1}", writerType.FullName, GetType(ObjectWriter).Name), NameOf(writerType))
            End If

            m_WriterType = writerType
        End Sub
    End Class
End Namespace
