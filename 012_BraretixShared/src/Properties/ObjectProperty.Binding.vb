Imports Braretix.Shared.Bindings

Namespace Properties
  ''' <summary>
  ''' A property is the target of at most one binding: the binding writes the source value into it
  ''' and, when the mode asks, copies its own changes back.
  ''' </summary>
  Partial Public MustInherit Class ObjectProperty
    Implements IBindingTarget

    Private m_Binding As IBinding

    Public ReadOnly Property IsBound As Boolean Implements IBindingTarget.IsBound
      Get
        Return m_Binding IsNot Nothing
      End Get
    End Property

    Public ReadOnly Property Binding As IBinding Implements IBindingTarget.Binding
      Get
        Return m_Binding
      End Get
    End Property

    ''' <summary> True when a binding writes into this property. </summary>
    Public ReadOnly Property HasIncomingBinding As Boolean
      Get
        Return Me.IsBound
      End Get
    End Property

    ''' <summary> The binding writing into this property, or Nothing. </summary>
    Public ReadOnly Property IncomingBinding As IBinding
      Get
        Return Me.Binding
      End Get
    End Property

    Private ReadOnly Property IBindingTarget_ValueType As Type Implements IBindingTarget.ValueType
      Get
        Return Me.ValueType
      End Get
    End Property

    Private Property IBindingTarget_Value As Object Implements IBindingTarget.Value
      Get
        Return Me.Value
      End Get
      Set(value As Object)
        Me.Value = value
      End Set
    End Property

    Private Event BindingTargetValueChanged As EventHandler(Of BindingTargetValueChangedEventArgs) Implements IBindingTarget.ValueChanged
    Public Event BindingChanged As IBindingTarget.BindingChangedEventHandler Implements IBindingTarget.BindingChanged

    ''' <summary>
    ''' Without force, a property already bound to another binding refuses the new one. With
    ''' force, the previous binding is disposed first.
    ''' </summary>
    Public Sub SetBinding(binding As IBinding, force As Boolean) Implements IBindingTarget.SetBinding
      If binding Is m_Binding Then Return

      If binding IsNot Nothing AndAlso m_Binding IsNot Nothing Then
        If Not force Then Throw New BindingException(binding.Source, Me, "The binding target is already bound.")
        m_Binding.Dispose()
      End If

      m_Binding = binding
      RaiseEvent BindingChanged(Me, New BindingTargetEventArgs(Me))
    End Sub

    ''' <summary>
    ''' Only changes of this property's own value reach the binding.
    ''' </summary>
    Private Sub OnValueChangedForBinding(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs) Handles Me.ValueChanged
      If e.Property Is Me Then
        RaiseEvent BindingTargetValueChanged(Me, New BindingTargetValueChangedEventArgs(Me, e.OldValue, e.NewValue))
      End If
    End Sub

  End Class
End Namespace
