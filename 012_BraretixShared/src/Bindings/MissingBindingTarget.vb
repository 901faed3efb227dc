Imports Braretix.Shared.Tools

Namespace Bindings


    'this type is used to represent an unresolved binding target
    'in a context where binding resolution could not be performed (for example in a lightweight object)
    Public Class MissingBindingTarget
        Implements IBindingTarget
        ''' <summary>
        ''' Only one binding is kept, unlike a missing source which can hold many.
        ''' </summary>
        Private m_Binding As IBinding

        Public Sub New()
        End Sub

        Public ReadOnly Property ValueType As Type Implements IBindingTarget.ValueType
            Get
                'A Missing/undefined source value can be assigned to any target type
                '=> consider the type is null, matching any target type
                Return Nothing
            End Get
        End Property

        Public Property Value As Object Implements IBindingTarget.Value
            Get
                Return Nothing
            End Get
            Set(ByVal value As Object)
                ' The getter always returns Nothing, and setting always throws, so an unresolved
                ' target never receives a value.
                Throw New Exception("Value cannot be set on a missing binding target")
            End Set
        End Property

        Public ReadOnly Property IsBound As Boolean Implements IBindingTarget.IsBound
            Get
                Return (m_Binding IsNot Nothing)
            End Get
        End Property

        Public ReadOnly Property Binding As IBinding Implements IBindingTarget.Binding
            Get
                Return m_Binding
            End Get
        End Property

        ''' <summary>
        ''' Text that the binding formatter writes in place of a query, so an unresolved target
        ''' keeps its reference when saved again.
        ''' </summary>
        Public Property MissingObjectRepresentation As String

        Public Event ValueChanged As EventHandler(Of BindingTargetValueChangedEventArgs) Implements IBindingTarget.ValueChanged
        Public Event BindingChanged As IBindingTarget.BindingChangedEventHandler Implements IBindingTarget.BindingChanged

        ''' <summary>
        ''' The first binding wins unless force is True; with force, Nothing clears it. No
        ''' BindingChanged event is raised here.
        ''' </summary>
        Public Sub SetBinding(binding As IBinding, force As Boolean) Implements IBindingTarget.SetBinding
            If m_Binding IsNot Nothing AndAlso Not force Then Return
            m_Binding = binding
        End Sub

    End Class

End Namespace
