' Builds a True/False list editor on a property grid and calls its key-up handler directly.
' Function and keypad keys must leave the selected item unchanged, while a letter selects the item
' starting with it.
Imports System.Windows.Forms
Imports Braretix.Win.PropertyGrid

''' <summary>The in-place editors of the property grid's expression properties (013).</summary>
Public Class PropertyGridEditingTests

    ''' <summary>The True/False list a boolean expression property is edited with.</summary>
    Private Class BooleanList
        Inherits ListExpressionControl(Of Boolean)

        ''' <summary>
        ''' Items are added in this order, so index 0 is True and index 1 is False.
        ''' </summary>
        Public Sub New(grid As VisualHint.SmartPropertyGrid.PropertyGrid)
            MyBase.New(grid)
            Me.AddItem(New ExpressionListItem(Of Boolean)("True", True))
            Me.AddItem(New ExpressionListItem(Of Boolean)("False", False))
        End Sub

        Public Sub PressKey(key As Keys)
            ' Calls the base class's key-up handler with a made-up KeyEventArgs, so no real
            ' keystroke or focus is needed.
            Me.m_EditorControl_KeyUp(Me.EditorControl, New KeyEventArgs(key))
        End Sub
    End Class

    <Fact>
    Public Sub AFunctionOrKeypadKeyLeavesTheChosenItem()
        Using grid As New VisualHint.SmartPropertyGrid.PropertyGrid(), list As New BooleanList(grid)
            Dim combo As ComboBox = CType(list.EditorControl, ComboBox)

            combo.SelectedIndex = 1
            ' F5 is a function key, so the chosen False stays.
            list.PressKey(Keys.F5)
            Assert.Equal("False", combo.Text)

            combo.SelectedIndex = 0
            list.PressKey(Keys.NumPad6)
            Assert.Equal("True", combo.Text)

            ' The letter F jumps to the item starting with it, here False.
            list.PressKey(Keys.F)
            Assert.Equal("False", combo.Text)
        End Using
    End Sub

End Class
