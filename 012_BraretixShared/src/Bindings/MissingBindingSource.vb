Imports System.Collections.Generic
Imports Braretix.Shared.Tools
Imports System.Linq

Namespace Bindings


    'this type is used to represent an unresolved binding source
    'in a context where binding resolution could not be performed (for example in a lightweight object)
    Public Class MissingBindingSource
        Implements IBindingSource

        ''' <summary>
        ''' Holds every binding attached to this placeholder; IsBound and Bindings both read from
        ''' it, so a source stays bound as long as one binding remains here.
        ''' </summary>
        Dim m_Bindings As New BindingCollection

        Public ReadOnly Property ValueType As Type Implements IBindingSource.ValueType
            Get
                'A Missing/undefined source value can be assigned to any target type
                '=> consider the type is null, matching any target type
                Return Nothing
            End Get
        End Property

        Public Property Value As Object Implements IBindingSource.Value
            Get
                Return Nothing
            End Get
            Set(value As Object)
                ' The getter always returns Nothing, and setting always throws, so nothing can
                ' push a value through an unresolved source.
                Throw New Exception("Value cannot be set on a mising binding source")
            End Set
        End Property

        Public ReadOnly Property IsBound As Boolean Implements IBindingSource.IsBound
            Get
                Return m_Bindings.Count <> 0
            End Get
        End Property

        Public ReadOnly Property Bindings As IEnumerable(Of IBinding) Implements IBindingSource.Bindings
            Get
                Return m_Bindings
            End Get
        End Property

        ''' <summary>
        ''' Text that the binding formatter writes in place of a query, so an unresolved source
        ''' keeps the reference it was loaded with when saved again.
        ''' </summary>
        Public Property MissingObjectRepresentation As String

        Public Event ValueChanged As EventHandler(Of BindingSourceValueChangedEventArgs) Implements IBindingSource.ValueChanged
        Public Event BindingAdded As IBindingSource.BindingAddedEventHandler Implements IBindingSource.BindingAdded
        Public Event BindingRemoved As IBindingSource.BindingRemovedEventHandler Implements IBindingSource.BindingRemoved
        ''' <summary>
        ''' ValueChanged and IsInSyncChanged are never raised by this class, because Value and
        ''' IsInSync never change.
        ''' </summary>
        Public Event IsInSyncChanged As IBindingSource.IsInSyncChangedEventHandler Implements IBindingSource.IsInSyncChanged
        'a missing source is always out of sync as it is missing the bindable value comimg from it
        Public ReadOnly Property IsInSync As Boolean Implements IBindingSource.IsInSync
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' The binding is added before BindingAdded is raised, so handlers already see it in
        ''' Bindings.
        ''' </summary>
        Public Sub AddBinding(binding As IBinding) Implements IBindingSource.AddBinding
            m_Bindings.Add(binding)
            'this handler is rised to make sure than anyone disposing of a binding can properly update the underlying object(s) linked to that binding
            'without that particular binding being part of this binding source
            RaiseEvent BindingAdded(Me, New BindingCollectionElementEventArgs(binding))
        End Sub

        Public Function RemoveBinding(binding As IBinding) As Boolean Implements IBindingSource.RemoveBinding
            ' A binding that is not held here returns False and raises no event, so BindingRemoved
            ' fires only once per binding actually removed.
            If Not m_Bindings.Remove(binding) Then Return False
            'this handler is rised to make sure than anyone disposing of a binding can properly update the underlying object(s) linked to that binding
            'without that particular binding being part of this binding source
            RaiseEvent BindingRemoved(Me, New BindingCollectionElementEventArgs(binding))
            Return True
        End Function

    End Class
End Namespace
