Namespace Properties
  ''' <summary>
  ''' A property can be changed in a batch, like a component, and tells whether the user interface
  ''' may cancel its changes.
  ''' </summary>
  Partial Public MustInherit Class ObjectProperty
    Implements IBatchUpdatable

    Private m_InUpdate As Boolean

    ''' <summary>
    ''' True unless the property carries a <see cref="CancellableAttribute"/> set to False.
    ''' </summary>
    Public Overridable ReadOnly Property IsCancellable As Boolean
      Get
        Dim cancellableAttr As CancellableAttribute = CType(Me.GetAttribute(GetType(CancellableAttribute), True), CancellableAttribute)
        Return cancellableAttr Is Nothing OrElse cancellableAttr.Cancellable
      End Get
    End Property

    Public ReadOnly Property InUpdate As Boolean Implements IBatchUpdatable.InUpdate
      Get
        Return Me.m_InUpdate
      End Get
    End Property

    Public Event BatchUpdateStarted(ByVal sender As Object, ByVal e As EventArgs) Implements IBatchUpdatable.BatchUpdateStarted
    Public Event BatchUpdateFinished(ByVal sender As Object, ByVal e As EventArgs) Implements IBatchUpdatable.BatchUpdateFinished

    ''' <summary>
    ''' Not counted, as for a component: a second BeginUpdate is ignored and the first EndUpdate
    ''' ends the batch.
    ''' </summary>
    Public Overridable Sub BeginUpdate() Implements IBatchUpdatable.BeginUpdate
      If Me.m_InUpdate Then Exit Sub
      Me.m_InUpdate = True
      RaiseEvent BatchUpdateStarted(Me, EventArgs.Empty)
    End Sub

    Public Overridable Sub EndUpdate() Implements IBatchUpdatable.EndUpdate
      If Not Me.m_InUpdate Then Exit Sub
      Me.m_InUpdate = False
      RaiseEvent BatchUpdateFinished(Me, EventArgs.Empty)
    End Sub

  End Class
End Namespace
