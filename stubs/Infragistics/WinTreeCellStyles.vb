' Stand-in for the commercial Infragistics WinForms library (UltraWinTree): the values a cell's
' AllowEdit and a column's TipStyleCell take.
Namespace Infragistics.Win.UltraWinTree
    Public Enum AllowCellEdit
        [Default]
        Disabled
        [ReadOnly]
        Full
        CellEditUsingEditor
    End Enum

    Public Enum TipStyleCell
        [Default]
        Show
        Hide
    End Enum
End Namespace
