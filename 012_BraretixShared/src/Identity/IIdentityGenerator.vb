Namespace Identity
    ''' <summary>
    ''' Makes a new identity for an object, unique within the given store.
    ''' </summary>
    Public Interface IIdentityGenerator

        Function GenerateObjectIdentity(obj As Object, store As IdentityStore) As Identity

    End Interface
End Namespace
