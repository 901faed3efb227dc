Namespace Lon.Drf

    ''' <summary>
    ''' Node info of a structure that comes from a custom DRF type rather than from a type file:
    ''' it has no type references to follow.
    ''' </summary>
    Public Class CustomDrfTypeNodeInfo
        Inherits NodeInfo
    End Class

End Namespace
