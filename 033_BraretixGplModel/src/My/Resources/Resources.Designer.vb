Option Strict On
Option Explicit On

Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class for the images of the IP model (blank placeholders).
    '''</summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("Braretix.Gpl.Model.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property alarm() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("alarm"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property trendlog16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("trendlog16"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
