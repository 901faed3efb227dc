Imports Infragistics.Win

Namespace Panes
''' <summary>
''' Draw filter that leaves out the focus rectangle of the elements it is set on.
''' </summary>
Public Class NoFocusDrawFilter
    Implements IUIElementDrawFilter

    Public Function GetPhasesToFilter(ByRef drawParams As UIElementDrawParams) As DrawPhase Implements IUIElementDrawFilter.GetPhasesToFilter
        Return DrawPhase.BeforeDrawFocus
    End Function

    ''' <summary>
    ''' True tells the control the focus is drawn, so it draws none.
    ''' </summary>
    Public Function DrawElement(ByVal drawPhase As DrawPhase, ByRef drawParams As UIElementDrawParams) As Boolean Implements IUIElementDrawFilter.DrawElement
        Return True
    End Function

End Class
End Namespace
