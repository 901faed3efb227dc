Imports Braretix.Shared.Collections
Imports Braretix.Shared.Runtime

Namespace ObjectWrite
    ''' <summary>
    ''' Represents the base class for an object writer.
    ''' </summary>
    Public MustInherit Class ObjectWriter
        Inherits TreeNode(Of ObjectWriter)

        ''' <summary>
        ''' Represents an <see cref="EventHandler"/> for writing events.
        ''' </summary>
        ''' <param name="sender">The <see cref="ObjectWriter"/> instance on which the event is invoked.</param>
        ''' <param name="e">The event arguments</param>
        Public Delegate Sub BeginWriteEventHandler(sender As Object, e As EventArgs)

        ''' <summary>
        ''' Represents an <see cref="EventHandler"/> for writing events.
        ''' </summary>
        ''' <param name="sender">The <see cref="ObjectWriter"/> instance on which the event is invoked.</param>
        ''' <param name="e">The event arguments</param>
        Public Delegate Sub EndWriteEventHandler(sender As Object, e As EventArgs)

        ''' <summary>
        ''' Represents the writer's root <see cref="ObjectWriterTree"/> node.
        ''' </summary>
        Protected Shadows ReadOnly Property Tree As ObjectWriterTree
            Get
                ' ChainWriter places every top-level writer under an ObjectWriterTree, and nested
                ' writers join that tree. The conversion relies on this.
                Return MyBase.Tree
            End Get
        End Property

        Private m_ObjectToWrite As Object
        ''' <summary>
        ''' Gets or sets the object instance to write.
        ''' </summary>
        Public Property ObjectToWrite As Object
            Get
                Return m_ObjectToWrite
            End Get
            Set(value As Object)
                ' Nothing is always accepted. Any other value must pass this writer's CanWrite for
                ' its runtime type.
                If value IsNot Nothing AndAlso Not CanWrite(value.GetType) Then
                    Throw New ArgumentException(String.Format("Objects of type {0} cannot be written using a writer of type {1}", value.GetType.FullName, Me.GetType.FullName), "value")
                End If

                m_ObjectToWrite = value
            End Set
        End Property

        Private m_WriterResolver As ObjectWriterResolver = ObjectWriterResolver.Default
        ''' <summary>
        ''' Gets or sets an <see cref="ObjectWriterResolver"/> instance managing resolution of writers externally to this writer.
        ''' </summary>
        Public Property WriterResolver As ObjectWriterResolver
            Get
                Return m_WriterResolver
            End Get
            Set(value As ObjectWriterResolver)
                ' Assigning Nothing restores Default, so the resolver is never Nothing.
                m_WriterResolver = If(value, ObjectWriterResolver.Default)
            End Set
        End Property

        Public MustOverride Function CanWrite(objectType As Type) As Boolean

        '----------------------------------------------------------------------

        Public Event BeginWrite As ObjectWriter.BeginWriteEventHandler
        Public Event EndWrite As ObjectWriter.EndWriteEventHandler

        Protected Sub New()
            MyBase.New()
        End Sub

#Region "Writing invokation ..."

        ''' <summary>
        ''' Chaining happens before this writer opens its own context scope, so it attaches under
        ''' the enclosing writer's context. Unchaining runs even when writing throws.
        ''' </summary>
        Protected Sub InvokeWrite(writeDelegate As Action)
            Try
                ChainWriter()

                InternalInvokeWrite(writeDelegate)
            Finally
                UnchainWriter()
            End Try
        End Sub

        Private Sub InternalInvokeWrite(writeDelegate As Action)
            ' The scope is disposed only after OnEndWrite, so end notifications still see this
            ' writer as the current context.
            Using New ObjectWritingContextInjectionScope(CreateContext)
                OnBeginWrite()
                Try
                    writeDelegate.Invoke()
                Finally
                    ' End notifications run even if the delegate throws, but not if OnBeginWrite
                    ' itself throws.
                    OnEndWrite()
                End Try
            End Using
        End Sub

#End Region


#Region "Event management"

        ''' <summary>
        ''' The object being written is notified before BeginWrite subscribers.
        ''' </summary>
        Protected Overridable Sub OnBeginWrite()
            Dim amsg As IWritableAware = TryCast(ObjectToWrite, IWritableAware)

            If amsg IsNot Nothing Then
                amsg.NotifyBeginWrite(Me)
            End If
            RaiseEvent BeginWrite(Me, EventArgs.Empty)
        End Sub

        Protected Overridable Sub OnEndWrite()
            Dim amsg As IWritableAware = TryCast(ObjectToWrite, IWritableAware)

            If amsg IsNot Nothing Then
                amsg.NotifyEndWrite(Me)
            End If
            RaiseEvent EndWrite(Me, EventArgs.Empty)
        End Sub

#End Region

#Region "Chains ..."

        Protected Overridable Function CreateContext() As ObjectWritingContext
            Return New ObjectWritingContext(Me)
        End Function

        Private Sub ChainWriter()
            Dim context As ObjectWritingContext = Nothing

            ' The context is looked up for the current thread only. A write started on another
            ' thread always begins its own tree.
            If ObjectWritingContextInjectionMonitor.TryGetObjectWritingContext(context) Then
                context.Writer.ChildNodes.Add(Me)
            Else
                Dim writerTree As New ObjectWriterTree

                writerTree.ChildNodes.Add(Me)
            End If
        End Sub

        Private Sub UnchainWriter()
            ' Services are released only when the outermost writer finishes. Nested writers simply
            ' detach from their parent.
            If IsRoot Then
                ' At the end of has root invokation, we unregister all services previously registered.
                Tree.UnregisterAllServices()
            End If

            Remove()
        End Sub

#End Region

    End Class
End Namespace
