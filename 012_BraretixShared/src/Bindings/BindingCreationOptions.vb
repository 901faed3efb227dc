Namespace Bindings
''' <summary>
''' Represents options defined when creating a new binding and: 
'''   - force the connection when the binding target is already bound.
'''   - the initial update mode.
'''   - whether to sync the object values right after the creation.
'''   - which object update after the binding creation (target from source, source from target, no update).
''' </summary>
Public Class BindingCreationOptions
    Implements ICloneable

#Region " Instance Data "
    ''' <summary>
    ''' Defaults set in New: force the binding, update on source changes, and copy source to target
    ''' right after creation.
    ''' </summary>
    Private _ForceBinding As Boolean
    Private _UpdateMode As BindingUpdateMode
    Private _UpdateDirection As BindingUpdateDirection
#End Region

    ''' <summary>
    ''' Gets or sets whether to force the binding when the target is already bound.
    ''' </summary>
    Public Property ForceBinding As Boolean
        Get
            Return _ForceBinding
        End Get
        Set(value As Boolean)
            _ForceBinding = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the initial update mode.
    ''' </summary>
    Public Property UpdateMode As BindingUpdateMode
        Get
            Return _UpdateMode
        End Get
        Set(value As BindingUpdateMode)
            _UpdateMode = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets which object update after the binding creation.
    ''' </summary>
    Public Property UpdateDirection As BindingUpdateDirection
        Get
            Return _UpdateDirection
        End Get
        Set(value As BindingUpdateDirection)
            _UpdateDirection = value
        End Set
    End Property

    Public Sub New()
        ' True lets a new binding take over a target that is already bound.
        ForceBinding = True
        UpdateMode = BindingUpdateMode.OnSourceChange
        ' CreateBinding performs this initial update only when the direction value is nonzero.
        UpdateDirection = BindingUpdateDirection.TargetFromSource
    End Sub

    ''' <summary>
    ''' All three settings are value types, so the clone shares nothing with the original.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Return New BindingCreationOptions() With {.ForceBinding = ForceBinding,
                                                  .UpdateMode = UpdateMode,
                                                  .UpdateDirection = UpdateDirection}
    End Function
End Class
End Namespace
