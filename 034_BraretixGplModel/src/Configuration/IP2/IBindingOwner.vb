Namespace Configuration.IP2
    ''' <summary>
    ''' Interface implemented by an object owning a Binding.
    ''' </summary>
    Public Interface IBindingOwner
        ''' <summary>
        ''' Gets the GUID of the owner.
        ''' </summary>
        ReadOnly Property [Guid] As String
    End Interface
End Namespace
