Imports Braretix.Shared.Serialization
Imports System.Runtime.Serialization

Namespace Bindings
''' <summary>
''' Represents a manager to create binding objects between source and target object.<br/>
''' A source may be linked to several target and vice versa and implementation of this component must take into account
''' any such relationship and must prevent infinite recursive binding situations.
''' </summary>
<Serializable>
Public MustInherit Class BindingManager
    Inherits SerializableObject
    Implements IBindingManager

#Region " Instance Data "
    ''' <summary>
    ''' Not serialized. Both constructors create an empty collection, so bindings never survive
    ''' deserialization and must be created again.
    ''' </summary>
    <NonSerialized> Private m_Bindings As BindingCollection
#End Region

    ''' <summary>
    ''' The list of existing bindings.
    ''' </summary>
    Public ReadOnly Property Bindings As IEnumerable(Of IBinding) Implements IBindingManager.Bindings
        Get
            Return m_Bindings
        End Get
    End Property

    Protected ReadOnly Property BindingCollection As BindingCollection
        Get
            Return m_Bindings
        End Get
    End Property

    Public Sub New()
        m_Bindings = New BindingCollection
    End Sub

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
        m_Bindings = New BindingCollection
    End Sub

    ''' <summary>
    ''' Creates a new <see cref="IBinding"/> object and sets the binding using the binding target.
    ''' </summary>
    ''' <param name="source"></param>
    ''' <param name="target"></param>
    ''' <returns></returns>
    Public Function CreateBinding(ByVal source As IBindingSource, ByVal target As IBindingTarget) As Object
        ' Uses default options: forced binding, OnSourceChange mode, and the target updated from
        ' the source.
        Return CreateBinding(source, target, New BindingCreationOptions())
    End Function

    ''' <summary>
    ''' Creates a new <see cref="IBinding"/> object and sets the binding using the binding target.
    ''' </summary>
    ''' <param name="source"></param>
    ''' <param name="target"></param>
    ''' <returns></returns>
    Public Function CreateBinding(ByVal source As IBindingSource, ByVal target As IBindingTarget, ByVal options As BindingCreationOptions) As IBinding Implements IBindingManager.CreateBinding
        ' Checked before any Binding object exists, so a rejected pair leaves nothing registered.
        ValidateBindingPair(source, target)

        Dim _binding As New Binding(Me, source, target)
        _binding.UpdateMode = options.UpdateMode
        Try
            _binding.Bind(options.ForceBinding)
            ' Added only after Bind succeeded.
            Me.BindingCollection.Add(_binding)
        Catch ex As Exception
            ' Runs whether or not Add was reached. The original exception is rethrown unchanged.
            Me.BindingCollection.Remove(_binding)
            Throw
        End Try

        ' Any nonzero direction triggers an initial update. A failure there is not thrown but
        ' shows in the binding's LastError.
        If options.UpdateDirection Then
            _binding.TryUpdateValue(options.UpdateDirection)
        End If

        Return _binding
    End Function

    ''' <summary>
    ''' Disposes the binding object and remove it from the caller internal collection.
    ''' </summary>
    ''' <param name="binding"></param>
    ''' <returns></returns>
    ''' <remarks>Called internally by <see cref="Binding.Dispose"/> after the primary operation is done.</remarks>
    Public Overridable Function DisposeBinding(ByVal binding As IBinding) As Boolean Implements IBindingManager.DisposeBinding
        If binding Is Nothing Then
            Throw New ArgumentNullException("binding",
                                            "Unable to dispose an unidentified binding")
        ElseIf binding.Manager IsNot Me Then
            Throw New InvalidOperationException(String.Format("{0} cannot dispose a binding that it does not currently manages.",
                                                              Me.GetType().FullName))
        Else
            ' Removed first, so when this call comes from Binding.Dispose, the Dispose below
            ' returns at once. Returns False for a binding this manager does not hold.
            If Not Me.BindingCollection.Remove(binding) Then
                Return False
            Else
                binding.Dispose()
                Return True
            End If
        End If
    End Function

    ''' <summary>
    ''' Gets the collection of <see cref="IBinding"/> having a common <see cref="IBindingSource"/>.
    ''' </summary>
    ''' <param name="source"></param>
    ''' <returns></returns>
    Public Function GetBindingsAsSource(ByVal source As IBindingSource) As List(Of IBinding) Implements IBindingManager.GetBindingsAsSource
        ' Returns a new list, so callers may dispose bindings while iterating it.
        Return New List(Of IBinding)(m_Bindings.Where(Function(b) b.Source Is source))
    End Function

    ''' <summary>
    ''' Gets the <see cref="IBinding"/> that have the same <see cref="IBindingTarget"/>.
    ''' </summary>
    ''' <param name="target"></param>
    ''' <returns></returns>
    Public Function GetBindingAsTarget(ByVal target As IBindingTarget) As IBinding Implements IBindingManager.GetBindingAsTarget
        ' Returns Nothing when no binding has this target.
        Return m_Bindings.FirstOrDefault(Function(b) b.Target Is target)
    End Function

    ''' <summary>
    ''' Checks that a binding operation is not prevented or failed for any reason.
    ''' </summary>
    ''' <param name="source">The binding source.</param>
    ''' <param name="target">The binding target.</param>
    ''' <remarks>
    ''' This method will be invoked before the binding takes place.
    ''' </remarks>
    Public Overridable Sub ValidateBindingPair(ByVal source As IBindingSource, ByVal target As IBindingTarget)
        If IsBindingRecursive(source, target) Then
            Throw New BindingException(source, target, "Invalid recursive binding pair")
        End If
    End Sub

    ''' <summary>
    ''' Checks that the <paramref name="target"/> is not any of an incoming rebinding reference.
    ''' </summary>
    ''' <param name="source">The binding source.</param>
    ''' <param name="target">The binding target.</param>
    ''' <returns>Returns a boolean value indicating whether the binding is recursive.</returns>
    Public Function IsBindingRecursive(ByVal source As IBindingSource, ByVal target As IBindingTarget) As Boolean
        Dim _sourceBindingTarget As IBindingTarget = TryCast(source, IBindingTarget)
        ' Walks from the source, viewed as a target, through each Binding link. Returns True as
        ' soon as the walk reaches target, and False when a step is not an IBindingTarget.
        While _sourceBindingTarget IsNot Nothing
            If _sourceBindingTarget Is target Then
                Return True
            Else
                If _sourceBindingTarget.Binding Is Nothing Then
                    Return False
                End If
                _sourceBindingTarget = TryCast(_sourceBindingTarget.Binding.Source, IBindingTarget)
            End If
        End While

        Return False
    End Function
End Class
End Namespace
