Imports RALNEZO.Core.Users

Namespace Roles
    ''' <summary>
    ''' Represents an element that supports roles.
    ''' </summary>
    Public Interface ISupportRoles
        ''' <summary>
        ''' User currently log in
        ''' </summary>
        ReadOnly Property User() As User

        ''' <summary>
        ''' Check if user can write 
        ''' </summary>
        ReadOnly Property CanWrite() As Boolean
    End Interface
End Namespace
