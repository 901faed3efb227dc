' Provides a reset button icon. Its enabled image is the application's "Reset" image, and its
' disabled and error images are recolored copies of it made with the base class's default colors.
Namespace UIPlatforms.Common.Configuration
    ''' <summary>
    ''' Common control to be used as reset button
    ''' </summary>
    Public Class CommonResetIcon
        Inherits CommonControlIcon

        Public Sub New()
            MyBase.New()
        End Sub

        Protected Overrides Sub InitializeDefaultImages()
            ' Locks on the runtime type so concurrent instances don't initialize at the same time.
            ' Once the enabled image is set, later calls return early.
            SyncLock Me.GetType()
                If Me._DefaultEnabledImage IsNot Nothing Then Exit Sub

                Me._DefaultEnabledImage = Gpl.UI.GplApplication.GetApplicationImage("Reset")
                ' Both variants are derived from the enabled image, so it must be loaded first.
                Me._DefaultDisabledImage = Braretix.Shared.Tools.ImageTools.ConvertToColor(Me._DefaultEnabledImage, DefaultDisabledColor)
                Me._DefaultErrorImage = Braretix.Shared.Tools.ImageTools.ConvertToColor(Me._DefaultEnabledImage, DefaultErrorColor)
            End SyncLock
        End Sub
    End Class

End Namespace
