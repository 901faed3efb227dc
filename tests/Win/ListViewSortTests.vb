Imports System.Windows.Forms

''' <summary>013's list view sorting a column by the values its cells keep in their Tag, as GFX's Watch List sorts its value column.</summary>
Public Class ListViewSortTests

    <Fact>
    Public Sub AValueColumnHoldingZeroAndNegativeValuesSortsByValue()
        Using list As New Braretix.Win.Controls.ListView() With {.View = View.Details, .AutoSortColumns = True}
            list.CreateControl()
            list.Columns.Add("Name")
            list.Columns.Add("Value")
            For Each value In {3.0F, 0.0F, -5.0F}
                list.Items.Add("point" & value).SubItems.Add(value.ToString()).Tag = value
            Next
            list.SortColumn(1, Braretix.Win.Controls.ColumnSortOrder.Ascending, True)
            Assert.Equal({"-5", "0", "3"}, list.Items.Cast(Of ListViewItem)().Select(Function(i) i.SubItems(1).Text).ToArray())
        End Using
    End Sub

End Class
