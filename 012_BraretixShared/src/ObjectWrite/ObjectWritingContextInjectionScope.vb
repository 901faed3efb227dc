' Scope that makes an ObjectWritingContext available to code running inside it, attached to the
' shared injection monitor. ObjectWriter opens one in a Using block around OnBeginWrite, the write
' delegate and OnEndWrite. Any writer started within that block finds this context and chains
' itself under the initiating writer.
Imports Braretix.Shared.Runtime

Namespace ObjectWrite
    Public Class ObjectWritingContextInjectionScope
        Inherits ConcurrentExecutionScope

        Private m_Context As ObjectWritingContext
        Public ReadOnly Property Context As ObjectWritingContext
            Get
                Return m_Context
            End Get
        End Property

        ''' <summary>
        ''' These Shadows properties re-expose the base scope links typed as this class, so callers
        ''' such as TryGetObjectWritingContext can read Context without casting. Each value comes
        ''' straight from the base property.
        ''' </summary>
        Public Shadows ReadOnly Property FirstScope As ObjectWritingContextInjectionScope
            Get
                Return MyBase.FirstScope
            End Get
        End Property

        Public Shadows ReadOnly Property LastScope As ObjectWritingContextInjectionScope
            Get
                Return MyBase.LastScope
            End Get
        End Property

        Public Shadows ReadOnly Property PreviousScope As ObjectWritingContextInjectionScope
            Get
                Return MyBase.PreviousScope
            End Get
        End Property

        Public Shadows ReadOnly Property NextScope As ObjectWritingContextInjectionScope
            Get
                Return MyBase.NextScope
            End Get
        End Property

        ''' <summary>
        ''' Creates a new instance of an <see cref="ObjectWritingContextInjectionScope"/> class.
        ''' </summary>
        ''' <param name="context">The <see cref="ObjectWritingContext"/> made available to the scope.</param>
        Public Sub New(context As ObjectWritingContext)
            ' Passing the singleton monitor ties every context scope to the same monitor that
            ' TryGetObjectWritingContext queries.
            MyBase.New(ObjectWritingContextInjectionMonitor.Instance)

            m_Context = context
        End Sub
    End Class
End Namespace
