Imports Braretix.Shared
''' <summary>
''' Reference from a variable to a resource usage through a binding, read back by Variable and
''' Resource.
''' </summary>
Public Class CommonVariableBindingReferenceInfo
    Inherits ExplicitReferenceInfo

    ''' <summary>
    ''' Gets the binding set on the component.
    ''' </summary>
    Public ReadOnly Property Variable As [Shared].Bindings.IBinding
        Get
            ' Throws InvalidCastException if From.Owner is not an IBinding.
            Return CType(From.Owner, [Shared].Bindings.IBinding)
        End Get
    End Property

    ''' <summary>
    ''' Gets the block referenced.
    ''' </summary>
    Public ReadOnly Property Resource As Configuration.ResourceUsageInfo
        Get
            Return CType([To], Configuration.ResourceUsageInfo)
        End Get
    End Property

    ''' <summary>
    ''' Creates a new CommonVariableBindingReferenceInfo.
    ''' </summary>
    ''' <param name="referenceable">The binding set on the variable.</param>
    ''' <param name="owner">The block that contains the variable.</param>
    ''' <param name="variable">The binding set on the variable.</param>
    Public Sub New(referenceable As IReferenceable, owner As Configuration.ResourceUsageInfo, variable As [Shared].Bindings.IBinding)
        MyBase.New(referenceable, variable, owner)
    End Sub

End Class
