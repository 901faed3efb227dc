' Stand-in for the commercial Infragistics WinForms library: the tool tip display styles that
' UltraToolTipManager.DisplayStyle takes (the stand-in's tool tips are plain Windows Forms tips in
' every style).
Namespace Infragistics.Win
    Public Enum ToolTipDisplayStyle
        Standard
        BalloonTip
        Office2007
    End Enum
End Namespace
