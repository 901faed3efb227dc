Option Strict On
Option Explicit On

Namespace My.Resources

    '''<summary>
    '''  The Scheduler's images (icons named by the tool keys), embedded as Braretix.Scheduler.Resources.
    '''</summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("Braretix.Scheduler.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property
    End Module
End Namespace
