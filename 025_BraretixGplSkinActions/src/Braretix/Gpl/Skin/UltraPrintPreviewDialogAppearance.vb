Imports Braretix.Gpl.Skin.Actions
Imports Infragistics.Win.Printing
Imports Braretix.Gpl.Skin

Namespace Global.Braretix.Gpl.Skin
    ''' <summary>
    ''' Declared in Braretix.Gpl.Skin, not Actions, and does not derive from BaseAppearanceManager.
    ''' </summary>
    Public Class UltraPrintPreviewDialogAppearance

        Public Sub New()

        End Sub

        Public Sub Execute(ByVal myObject As Object, ByVal args() As Object)

        End Sub
    End Class
End Namespace
