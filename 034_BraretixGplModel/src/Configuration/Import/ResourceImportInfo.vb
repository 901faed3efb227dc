Imports Braretix.Shared.Identity

Namespace Configuration.Import
    ''' <summary>
    ''' Base class for a resource import info.
    ''' </summary>
    Public MustInherit Class ResourceImportInfo
        Implements IResourceImportInfo

        ''' <inheritdoc/>
        Public Property Name As String Implements ISimpleIdentification.Name

        ''' <inheritdoc/>
        Public Property Description As String Implements IResourceImportInfo.Description

        ''' <summary>
        ''' Name and Description are set after construction through their property setters.
        ''' </summary>
        Protected Sub New()
        End Sub

    End Class

    ''' <summary>
    ''' Base class for a resource import info that is identifier by a <see href="GUID"/> key.
    ''' </summary>
    Public MustInherit Class KeyBasedResourceImportInfo
        Inherits ResourceImportInfo
        Implements IKeyBasedIdentification

        ''' <inheritdoc/>
        Public ReadOnly Property Key As String Implements IKeyBasedIdentification.Key

#Region "Utilities"
        ''' <summary>
        ''' Tries to get a <see cref="ResourceUsageInfo"/> key. This is necessary because a resource usage info can be from an identity key provider or identity key aware object.
        ''' </summary>
        ''' <param name="res">The <see cref="ResourceUsageInfo"/>.</param>
        ''' <param name="key">The key read.</param>
        ''' <returns>True if the key has been retieved or false otherwise.</returns>
        Public Shared Function TryGetResourceKey(ByVal res As ResourceUsageInfo, ByRef key As String) As Boolean

            ' IIdentityKeyProvider is checked first, so a resource implementing both interfaces
            ' yields GetKey, not Key. A Nothing res fails both casts and returns False with key
            ' unchanged.
            Dim keyProvider As IIdentityKeyProvider = TryCast(res, IIdentityKeyProvider)

            If keyProvider IsNot Nothing Then
                key = keyProvider.GetKey()
                Return True

            End If

            Dim keyAware As IIdentityKeyAware = TryCast(res, IIdentityKeyAware)

            If keyAware IsNot Nothing Then
                key = keyAware.Key
                Return True
            End If

            Return False

        End Function

        ''' <summary>
        ''' Compares the identity key of a <see cref="ResourceUsageInfo"/> and a key.
        ''' </summary>
        ''' <param name="res">The <see cref="ResourceUsageInfo"/>.</param>
        ''' <param name="key">The key to compare.</param>
        ''' <returns>True if the identity key of the resource usage info and the provided key are the same. False otherwise.</returns>
        Public Shared Function IsResourceKeyEqualTo(ByVal res As ResourceUsageInfo, ByVal key As String) As Boolean

            Dim resourceKey As String = Nothing
            ' A resource without a key never equals any key, not even Nothing.
            If Not TryGetResourceKey(res, resourceKey) Then
                Return False
            End If

            Return AreKeysEqual(resourceKey, key)

        End Function

        Public Shared Function AreKeysEqual(ByVal key1 As String, ByVal key2 As String) As Boolean
            ' Case-insensitive under the invariant culture. Two Nothing keys are equal, but
            ' Nothing and "" are not.
            Return String.Equals(key1, key2, StringComparison.InvariantCultureIgnoreCase)
        End Function
#End Region

        Public Sub New(ByVal key As String)
            ' Key has no setter, so this constructor is the only place it is assigned.
            Me.Key = key
        End Sub

    End Class

    ''' <summary>
    ''' Base class for a resource import info.
    ''' </summary>
    Public MustInherit Class NumberBasedResourceImportInfo
        Inherits ResourceImportInfo
        Implements INumberBasedIdentification


        Public ReadOnly Property Number As Integer Implements INumberBasedIdentification.Number

        ''' <inheritdoc/>
        Public ReadOnly Property Index As Integer Implements IIndexBasedIdentification.Index
            Get
                ' Number is 1-based and Index 0-based: Number 1 gives Index 0, and Number 0 gives
                ' -1.
                Return Me.Number - 1
            End Get
        End Property

        Public Sub New(ByVal number As Integer)
            Me.Number = number

        End Sub

    End Class

End Namespace
