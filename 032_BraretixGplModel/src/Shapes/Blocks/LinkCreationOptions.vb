Namespace Shapes.Blocks
''' <summary>
''' Global options when creating links between blocks.
''' </summary>
Public Class LinkCreationOptions

    ''' <summary>
    ''' Shared mutable instance, so setting a property here changes it for every caller that reads
    ''' Default.
    ''' </summary>
    Public Shared Property [Default] As LinkCreationOptions = New LinkCreationOptions

    Public Property AllowLinkFromProgramOnlyPort As Boolean = False
    Public Property AllowLinkToProgramOnlyPort As Boolean = False

End Class

End Namespace
