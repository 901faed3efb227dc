' Provides the default enabled, disabled and error images for the configuration icon. The enabled
' image is loaded from the application images, and the other two are color-converted from it.
#Region " Imports "

Imports Braretix.Shared.Tools

#End Region

Namespace UIPlatforms.Common.Configuration

    Public Class CommonConfigurationIcon
        Inherits CommonControlIcon

#Region " Initialization "

        Public Sub New()
        End Sub

        Protected Overrides Sub InitializeDefaultImages()
            SyncLock Me.GetType()
                ' Once the enabled image is set, later calls return without building the images
                ' again. The lock on the type object keeps concurrent first calls from building
                ' them twice.
                If _DefaultEnabledImage IsNot Nothing Then
                    Exit Sub
                End If

                _DefaultEnabledImage = GplApplication.GetApplicationImage("ResourcesViewer")
                _DefaultDisabledImage = ImageTools.ConvertToColor(_DefaultEnabledImage, DefaultDisabledColor)
                _DefaultErrorImage = ImageTools.ConvertToColor(_DefaultEnabledImage, DefaultErrorColor)
            End SyncLock
        End Sub

#End Region

    End Class

End Namespace
