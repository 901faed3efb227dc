' Produces the first free key of the form prefix, number, suffix, counting from 1. A Nothing
' prefix or suffix counts as empty. The store is only read, so the caller must add the result; two
' calls without adding in between return the same key.
Namespace Identity
<Serializable()> _
Public Class IncrementalIdentityGenerator
    Implements IIdentityGenerator

#Region "Private members"
    Private _KeyPrefix As String
    Private _KeySuffix As String
#End Region

#Region "Public properties"
    Public Property KeyPrefix As String
        Get
            Return _KeyPrefix
        End Get
        Set(value As String)
            _KeyPrefix = value
        End Set
    End Property

    Public Property KeySuffix As String
        Get
            Return _KeySuffix
        End Get
        Set(value As String)
            _KeySuffix = value
        End Set
    End Property
#End Region

#Region "Public methods"
    Public Function GenerateObjectIdentity(obj As Object, store As IdentityStore) As Identity Implements IIdentityGenerator.GenerateObjectIdentity
        Dim i As UInt32 = 1 'Starting the numbering with 1 is a UX matter
        Do
            ' With prefix "Item", no suffix and "Item1", "Item2" taken, the loop returns "Item3".
            Dim key As String = (If(KeyPrefix, String.Empty)) & i & (If(KeySuffix, String.Empty))
            If Not store.ContainsKey(key) Then
                Return New Identity(key, obj)
            End If
            i += 1UI
        Loop While i <= UInt32.MaxValue
        Throw New IdentityException("No identity keys left")
    End Function
#End Region
End Class
End Namespace
