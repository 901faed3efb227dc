' Orders list view items by one subitem column. Compare takes each item's subitem at SortIndex,
' using its Tag when that is a value type or string and its Text otherwise. SortOrder decides
' whether the result is returned as is or reversed.
Namespace Controls
Public Class ListViewSorter
    Implements System.Collections.IComparer
    Private m_SortIndex As Integer
    Private m_SortOrder As ColumnSortOrder

    Public Property SortIndex() As Integer
        Get
            Return m_SortIndex
        End Get
        Set(ByVal value As Integer)
            m_SortIndex = value
        End Set
    End Property

    Public Property SortOrder() As ColumnSortOrder
        Get
            Return m_SortOrder
        End Get
        Set(ByVal value As ColumnSortOrder)
            m_SortOrder = value
        End Set
    End Property

    ''' <summary>
    ''' Arguments that are not ListViewItem compare as equal. An item lacking the column yields
    ''' Nothing, which sorts before the other item when ascending and after it when descending.
    ''' </summary>
    Public Overridable Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        Dim item1 As ListViewItem = TryCast(x, ListViewItem)
        Dim item2 As ListViewItem = TryCast(y, ListViewItem)

        If item1 Is Nothing Or item2 Is Nothing Then
            Return 0
        End If


        Dim Obj1 As Object = Nothing
        Dim Obj2 As Object = Nothing

        If item1.SubItems.Count > m_SortIndex Then
            ' A Tag lets a column sort by value rather than by display text. Tags 9 and 10 compare
            ' as numbers and put 9 first, while Texts "9" and "10" compare as strings and put "10"
            ' first.
            If TypeOf item1.SubItems(m_SortIndex).Tag Is ValueType OrElse TypeOf item1.SubItems(m_SortIndex).Tag Is String Then
                Obj1 = item1.SubItems(m_SortIndex).Tag
            End If
        End If

        If Obj1 Is Nothing Then
            If item1.SubItems.Count > m_SortIndex Then
                Obj1 = item1.SubItems(m_SortIndex).Text
            End If
        End If


        If item2.SubItems.Count > m_SortIndex Then
            If TypeOf item2.SubItems(m_SortIndex).Tag Is ValueType OrElse TypeOf item2.SubItems(m_SortIndex).Tag Is String Then
                Obj2 = item2.SubItems(m_SortIndex).Tag
            End If
        End If

        If Obj2 Is Nothing Then
            If item2.SubItems.Count > m_SortIndex Then
                Obj2 = item2.SubItems(m_SortIndex).Text
            End If
        End If

        If Obj1 Is Nothing AndAlso Obj2 IsNot Nothing Then
            Return CInt(IIf(m_SortOrder = ColumnSortOrder.Ascending, -1, 1))
        ElseIf Obj1 IsNot Nothing AndAlso Obj2 Is Nothing Then
            Return CInt(IIf(m_SortOrder = ColumnSortOrder.Ascending, 1, -1))
        ElseIf Obj1 Is Nothing AndAlso Obj2 Is Nothing Then
            Return 0
        ElseIf Obj1 > Obj2 Then
            Return CInt(IIf(m_SortOrder = ColumnSortOrder.Ascending, 1, -1))
        ElseIf Obj1 < Obj2 Then
            Return CInt(IIf(m_SortOrder = ColumnSortOrder.Ascending, -1, 1))
        Else
            Return 0
        End If
    End Function
End Class
End Namespace
