' Per-scope memo of identity lookups, so repeated key and sibling resolution within one scope is
' computed once.
Namespace Identity
Public Class IdentityResolutionCache

#Region "Private members"
    ''' <summary>
    ''' Outer key is the identity family; the inner map groups objects by their lowercased identity
    ''' key.
    ''' </summary>
    Private _ResolvedIdentitySiblings As New Dictionary(Of String, Dictionary(Of String, List(Of IIdentityKeyDriven)))
    ''' <summary>
    ''' Keyed by provider object; the stored key is reused for as long as the cache lives.
    ''' </summary>
    Private _ResolvedIdentityKeys As New Dictionary(Of IIdentityKeyProvider, String)
#End Region

#Region "Public properties"
    Public ReadOnly Property ResolvedIdentitySiblings As Dictionary(Of String, Dictionary(Of String, List(Of IIdentityKeyDriven)))
        Get
            Return _ResolvedIdentitySiblings
        End Get
    End Property

    Public ReadOnly Property ResolvedIdentityKeys As Dictionary(Of IIdentityKeyProvider, String)
        Get
            Return _ResolvedIdentityKeys
        End Get
    End Property
#End Region
End Class
End Namespace
