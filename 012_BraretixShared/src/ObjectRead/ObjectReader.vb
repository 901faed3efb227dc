Imports Braretix.Shared.ObjectRead

Namespace ObjectRead
  ''' <summary>
  ''' Base class for object composite readers.
  ''' </summary>
  ''' <remarks></remarks>
  Public MustInherit Class ObjectReader
    Inherits Collections.TreeNode(Of ObjectReader)

#Region "Members"

    Private m_ObjectToRead As Object
    Private m_ReaderResolver As ObjectReaderResolver

#End Region

    Public Event BeginRead(sender As Object, e As EventArgs)
    Public Event EndRead(sender As Object, e As EventArgs)

#Region "Constructor - hidden"

    ''' <summary>
    ''' Setting ReaderResolver to Nothing restores this same default.
    ''' </summary>
    Protected Sub New()
      Me.m_ReaderResolver = ObjectReaderResolver.Default
    End Sub

#End Region

#Region "Properties"

    'Must be hidden, userother to avoid ambiguity with IService which exposes Tree.
    Protected Overloads ReadOnly Property Tree As ObjectReaderTree
      Get
        Return DirectCast(MyBase.Tree, ObjectReaderTree)
      End Get
    End Property

    Public Property ObjectToRead As Object
      Get
        Return Me.m_ObjectToRead
      End Get
      Set(value As Object)
        ' Nothing is always accepted; only a non-null value is checked against CanRead.
        If value IsNot Nothing AndAlso Not Me.CanRead(value.GetType) Then
          Throw New ArgumentException(String.Format("Objects of type {0} cannot be read using a reader of type {1}",
                                                    value.GetType.FullName,
                                                    Me.GetType.FullName),
                                      "value")
        End If

        Me.m_ObjectToRead = value
      End Set
    End Property

    Public Property ReaderResolver As ObjectReaderResolver
      Get
        Return Me.m_ReaderResolver
      End Get
      Set(value As ObjectReaderResolver)
        Me.m_ReaderResolver = If(value, ObjectReaderResolver.Default)
      End Set
    End Property

#End Region

#Region "Mandatory Overrides"

    Public MustOverride Function CanRead(objectType As Type) As Boolean

#End Region

#Region "Reading"

    ''' <summary>
    ''' The reader joins the tree before reading and always leaves it, even when reading throws.
    ''' </summary>
    Protected Sub InvokeRead(readDelegate As Action)
      Try
        Me.ChainReader()

        Me.InternalInvokeRead(readDelegate)
      Finally
        Me.UnchainReader()
      End Try
    End Sub

    Private Sub InternalInvokeRead(readDelegate As Action)
      'This block of code sets the object reading context to this object.
      'It thus allows children node deserializer to inherit the deserialization context
      'in which they are called from.
      Using ctxtScope As New ObjectReadingContextInjectionScope(Me.CreateContext())
        ' BeginRead runs inside the new context; EndRead runs even when the delegate throws, and
        ' before the scope is disposed.
        Me.OnBeginRead()

        Try
          'Here we call the read delegate.
          readDelegate.Invoke()
        Finally
          Me.OnEndRead()
        End Try
      End Using
    End Sub

#End Region

#Region "Service Management"

    Protected Overridable Sub OnBeginRead()
      If TypeOf (Me.ObjectToRead) Is IReadableAware Then
        DirectCast(Me.ObjectToRead, IReadableAware).NotifyBeginRead(Me)
      End If

      RaiseEvent BeginRead(Me, EventArgs.Empty)
    End Sub

    Protected Overridable Sub OnEndRead()
      If TypeOf (Me.ObjectToRead) Is IReadableAware Then
        DirectCast(Me.ObjectToRead, IReadableAware).NotifyEndRead(Me)
      End If

      RaiseEvent EndRead(Me, EventArgs.Empty)
    End Sub

    Protected Overridable Function CreateContext() As ObjectReadingContext
      Return New ObjectReadingContext(Me)
    End Function

#End Region

#Region "Chaining"

    ''' <summary>
    ''' Runs before this reader creates its own context, so the context found still belongs to the
    ''' calling reader, which becomes the parent.
    ''' </summary>
    Private Sub ChainReader()
      Dim readContext As ObjectReadingContext = Nothing

      'If theres a parent, make it the parent of this reader.
      If ObjectReadingContextInjectionMonitor.TryGetObjectReadingContext(readContext) Then
        readContext.Reader.ChildNodes.Add(Me)
      Else
        'We make the current reader the root of the new tree
        Dim readerTree As New ObjectReaderTree

        readerTree.ChildNodes.Add(Me)
      End If
    End Sub

    Private Sub UnchainReader()
      ' Only the root unregisters services, because nested readers share its tree.
      If Me.IsRoot Then
        'By unregistering all services, an object reader or manager can unhook itself from any event
        'it may have subscribed to.
        Me.Tree.UnregisterAllServices()
      End If

      ' Removal comes last so the root can still reach its tree while unregistering.
      Me.Remove()
    End Sub

#End Region

  End Class

End Namespace


Namespace ObjectRead.Extensions
  Public Module ReadableObjectExtensions

    <System.Runtime.CompilerServices.Extension()>
    Public Function HasReader(Of T As ObjectReader)(thisObject As IReadableObject, Optional readerResolver As ObjectReaderResolver = Nothing) As Boolean

      ' A Nothing resolver means ObjectReaderResolver.Default.
      Return (If(readerResolver, ObjectReaderResolver.Default)).HasReader(Of T)(thisObject.GetType)

    End Function


    <System.Runtime.CompilerServices.Extension()>
    Public Function CreateReader(Of T As ObjectReader)(thisObject As IReadableObject, Optional readerResolver As ObjectReaderResolver = Nothing) As T

      Dim reader As ObjectReader = (If(readerResolver, ObjectReaderResolver.Default)).CreateReader(Of T)(thisObject.GetType)

      ' The setter runs CanRead, so a reader that does not accept this object type throws
      ' ArgumentException.
      reader.ObjectToRead = thisObject

      Return CType(reader, T)
    End Function

  End Module

End Namespace
