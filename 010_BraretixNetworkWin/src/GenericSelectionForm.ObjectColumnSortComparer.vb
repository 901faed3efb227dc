Imports Infragistics.Win.UltraWinTree
Imports Braretix.Shared.Tools

Partial Public Class GenericSelectionForm

    ''' <summary>
    ''' Sorts a column by the text shown in its cells (UltraTreeNodeCell values), numbers within the
    ''' text compared by value.
    ''' </summary>
    Protected Class ObjectColumnSortComparer
        Implements IComparer

        Private m_TextComparer As New NumericTextComparer

        Public Function Compare(item1 As Object, item2 As Object) As Integer Implements IComparer.Compare
            Dim s1 As String = CType(CType(item1, UltraTreeNodeCell).Value, String)
            Dim s2 As String = CType(CType(item2, UltraTreeNodeCell).Value, String)

            Return m_TextComparer.Compare(s1, s2)
        End Function
    End Class

End Class
