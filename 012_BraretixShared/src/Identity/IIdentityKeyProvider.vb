Namespace Identity
    ''' <summary>
    ''' An object identified by a key within its identity family.
    ''' </summary>
    Public Interface IIdentityKeyProvider

        ReadOnly Property IdentityFamily As String

        Function GetKey() As String

    End Interface

    ''' <summary>
    ''' An object whose key must stay unique among its siblings.
    ''' </summary>
    Public Interface IIdentityKeyDriven
        Inherits IIdentityKeyProvider

        Sub ValidateKey()
        Function GetKeySiblings() As List(Of IIdentityKeyDriven)

    End Interface

    ''' <summary>
    ''' An object that stores the key given to it.
    ''' </summary>
    Public Interface IIdentityKeyAware

        ReadOnly Property Key As String

        Sub SetKey(key As String)

    End Interface

    Public Interface IKeyBasedIdentification

        ReadOnly Property Key As String

    End Interface

    Public Interface INumberBasedIdentification
        Inherits IIndexBasedIdentification

        ReadOnly Property Number As Integer

    End Interface

    Public Interface ISimpleIdentification

        Property Name As String

    End Interface

    Public Interface IIndexBasedIdentification

        ReadOnly Property Index As Integer

    End Interface
End Namespace
