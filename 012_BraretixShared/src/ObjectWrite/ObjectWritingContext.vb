Namespace ObjectWrite
    ''' <summary>
    ''' Carries the writer that opened the current writing scope. Writers started inside that scope
    ''' become its children.
    ''' </summary>
    Public Class ObjectWritingContext
        Private m_Writer As ObjectWriter
        ''' <summary>
        ''' Gets the initiator <see cref="ObjectWriter"/> instance.
        ''' </summary>
        Public ReadOnly Property Writer As ObjectWriter
            Get
                Return m_Writer
            End Get
        End Property
        Public Sub New(writer As ObjectWriter)
            MyBase.New()

            m_Writer = writer
        End Sub
    End Class
End Namespace
