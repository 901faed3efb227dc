''' <summary>
''' Fills a combo box with ComboBoxItem wrappers of T and lets the user pick one. The items are
''' either every value of enum T minus the exceptions, or a supplied list. The value equal to the
''' default is preselected, and OK exposes the chosen wrapper through SelectedItem. LoadItems has to
''' run before the dialog is shown. The enum overload needs T to be an enum type, because
''' [Enum].GetValues rejects any other type.
''' </summary>
Public Class SelectItem(Of T)

    Public Property SelectedItem As Braretix.Win.Graphics.TrendLog.ComboBoxItem(Of T) = Nothing


    Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click
        ' With nothing chosen, OK leaves the dialog open and SelectedItem unchanged.
        If ComboBoxEnum.SelectedItem Is Nothing Then Exit Sub

        SelectedItem = CType(ComboBoxEnum.SelectedItem, Braretix.Win.Graphics.TrendLog.ComboBoxItem(Of T))
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Public Sub LoadItems(ByVal defaultItem As T, ByVal owner As Braretix.Win.Graphics.TrendLog.TrendLogManager, ByVal ParamArray exceptions As T())
        Dim cbEnumItem As Braretix.Win.Graphics.TrendLog.ComboBoxItem(Of T)

        For Each value As T In [Enum].GetValues(GetType(T))
            If ContainsItem(value, exceptions) = True Then Continue For

            cbEnumItem = New Braretix.Win.Graphics.TrendLog.ComboBoxItem(Of T)(value)
            ComboBoxEnum.Items.Add(cbEnumItem)

            If value.Equals(defaultItem) = True Then
                SelectedItem = cbEnumItem
            End If
        Next

        ' SelectedItem is still Nothing here when no value matched the default and nothing set it
        ' earlier, so the combo box is left unselected.
        If SelectedItem IsNot Nothing Then
            ComboBoxEnum.SelectedItem = SelectedItem
        End If

        ComboBoxEnum.Select()
    End Sub


    '   Method :    LoadItems
    Public Sub LoadItems(ByVal defaultItem As T, ByVal items As List(Of T))
        Dim cbEnumItem As Braretix.Win.Graphics.TrendLog.ComboBoxItem(Of T)

        For Each value As T In items
            cbEnumItem = New Braretix.Win.Graphics.TrendLog.ComboBoxItem(Of T)(value)
            ComboBoxEnum.Items.Add(cbEnumItem)

            ' If the list holds the default more than once, the last matching wrapper is the one
            ' selected.
            If value.Equals(defaultItem) = True Then
                SelectedItem = cbEnumItem
            End If
        Next

        If SelectedItem IsNot Nothing Then
            ComboBoxEnum.SelectedItem = SelectedItem
        End If

        ComboBoxEnum.Select()
    End Sub

    '   Method :    ContainsItem
    '   Purpose :   Return true if enum is in list of exceptions.
    '   Inputs :    item    T   -   Item to be checked.
    '               exceptions
    '   Returns :   true    -   Item is in the list of exceptions.
    Private Function ContainsItem(ByVal item As T, ByVal exceptions As T()) As Boolean
        ' An empty ParamArray arrives as a zero-length array, which excludes nothing.
        If exceptions Is Nothing Then Return False
        If exceptions.Length = 0 Then Return False

        For Each ex As T In exceptions
            If ex.Equals(item) Then Return True
        Next

        Return False
    End Function

End Class
