' Changes how application menu header elements are drawn, giving them a white background with a
' vertical gradient. GetPhasesToFilter asks for a draw phase only for those elements, and
' DrawElement then alters their appearance data while leaving other elements untouched.
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolbars

Friend Class ApplicationMenuHeaderFilter
    Implements Infragistics.Win.IUIElementDrawFilter
    Public Sub New()

    End Sub
    Public Function DrawElement(ByVal drawPhase As Infragistics.Win.DrawPhase, ByRef drawParams As Infragistics.Win.UIElementDrawParams) As Boolean Implements Infragistics.Win.IUIElementDrawFilter.DrawElement
        If TypeOf drawParams.Element Is ApplicationMenuHeaderUIElement Then
            drawParams.AppearanceData.BackColor = Color.White
            drawParams.AppearanceData.BackGradientStyle = GradientStyle.Vertical
        End If
        ' Returning False lets normal drawing go on, and it uses the appearance data changed
        ' above.
        Return False
    End Function
    Public Function GetPhasesToFilter(ByRef drawParams As Infragistics.Win.UIElementDrawParams) As Infragistics.Win.DrawPhase Implements Infragistics.Win.IUIElementDrawFilter.GetPhasesToFilter
        If TypeOf drawParams.Element Is ApplicationMenuHeaderUIElement Then
            Return CType(8, DrawPhase)
        End If
        Return Nothing
    End Function

End Class
