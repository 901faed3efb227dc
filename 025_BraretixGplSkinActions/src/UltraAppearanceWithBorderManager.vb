' Applies a single-colour appearance: the back colour serves as both gradient colours, and the
' border gets that colour too.
Imports Infragistics.Win

Public Class UltraAppearanceWithBorderManager : Inherits UltraAppearanceManager
 

    Public Sub New(ByVal backColor As Color, ByVal foreColor As Color, style As GradientStyle)
        MyBase.New(backColor, foreColor, backColor, style)

    End Sub

    Public Overrides Sub Execute(value As Object, ParamArray params As Object())
        ' Values that aren't Appearance objects are skipped.
        If value Is Nothing OrElse Not TypeOf value Is Appearance Then Return
        MyBase.Execute(value)
        DirectCast(value, Appearance).BorderColor = BackColor
    End Sub
End Class
