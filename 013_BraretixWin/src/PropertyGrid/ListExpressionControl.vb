' Provides a drop-down editor for expression properties whose values come from a fixed list of
' labelled items of type T. Items enter through AddItem, which keeps the list and its
' auto-complete source in step. Picking an entry writes the item's value to the property and
' commits it. Typing a letter or digit puts the first label starting with it into the text.
Imports Braretix.Win.Controls

Namespace PropertyGrid
Public Class ListExpressionControl(Of T)

    Inherits BaseExpressionControl

    Sub New(ByVal grid As VisualHint.SmartPropertyGrid.PropertyGrid)
        MyBase.New(grid)

        Me.InitializeComponent()

        Me.Visible = False
        Me.EditorControl = Me.DropDownList1
        Me.ValueMember = "SelectedIndex"

    End Sub

    Public ReadOnly Property Items() As System.Collections.IList
        Get
            Return Me.DropDownList1.Items
        End Get
    End Property

#Region "Control Event Handlers"

    Private Sub DropDownList1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DropDownList1.SelectedIndexChanged

        ' Skipped with no property attached or while m_DisableUpdate is set; otherwise the change
        ' switches to value mode and commits at once.
        If Not IsNothing(Me.ExpressionProperty) AndAlso Not m_DisableUpdate Then
            m_ValueChanged = True
            Me.DisplayMode = ExpressionDisplayModes.Value
            Me.ExpressionProperty.Value = Me.GetValueFromValueEditor()
            Me.CommitChanges(True)
        End If
    End Sub

    Private Sub DropDownList1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles DropDownList1.KeyPress
        ' Swallows typed characters, so the text changes only by selection and through the KeyUp
        ' handler.
        e.Handled = True
    End Sub

    Protected Friend Overrides Sub m_EditorControl_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        MyBase.m_EditorControl_KeyUp(sender, e)
        If Not e.Handled Then
            'assert that we start witht he character
            Dim code As Keys = e.KeyCode
            ' Keypad digits are mapped onto top-row digits, so NumPad3 is handled as D3.
            If code >= Keys.NumPad0 AndAlso code <= Keys.NumPad9 Then code = CType(code - Keys.NumPad0 + Keys.D0, Keys)
            If Not ((code >= Keys.A AndAlso code <= Keys.Z) OrElse (code >= Keys.D0 AndAlso code <= Keys.D9)) Then Return
            ' For A to Z and D0 to D9 the key code equals the character code of the upper-case
            ' letter or digit.
            Dim c As Char = Char.ToLower(Chr(code))

            'find the character
            Dim found As IEnumerable(Of String) = (From s In Me.DropDownList1.AutoCompleteCustomSource.Cast(Of Object)() Select str = CType(s, String) Where Char.ToLower(str.First()) = c)
            If found.Count() = 0 Then Return
            ' Labels are searched in adding order: with True and False, pressing f puts False in
            ' the text.
            Me.DropDownList1.Text = found.First()

        End If
    End Sub

#End Region

    Public Overrides Function GetExpressionFromValueEditor() As String
        Return CType(Me.DropDownList1.SelectedItem, ExpressionListItem(Of T)).Display
    End Function

    Public Overrides Function GetValueFromValueEditor() As Object
        If Me.DropDownList1.SelectedItem Is Nothing Then
            Return Nothing
        Else
            Return CType(Me.DropDownList1.SelectedItem, ExpressionListItem(Of T)).Value
        End If
    End Function

    Public Overrides Function GetValueForEditor() As Object
        ' FindString matches the value's text as a case-insensitive prefix; its index feeds the
        ' SelectedIndex value member.
        Return CType(Me.EditorControl, ComboBox).FindString(ExpressionProperty.Value.ToString())
    End Function

    Public Sub AddItem(ByVal item As ExpressionListItem(Of T))
        Me.DropDownList1.Items.Add(item)
        ' The label also goes to the auto-complete source that the KeyUp search reads.
        Me.DropDownList1.AutoCompleteCustomSource.Add(item.Display)
    End Sub

End Class

''' <summary>
''' Pairs a label with a typed value; ToString returns the label, which is what the drop-down shows.
''' </summary>
<System.ComponentModel.DefaultProperty("Value")> _
Public Class ExpressionListItem(Of T)
    Private _Display As String
    Private _Value As T

    Public Property Display() As String
        Get
            Return _Display
        End Get
        Set(ByVal Value As String)
            _Display = Value
        End Set
    End Property

    Public Property Value() As T
        Get
            Return _Value
        End Get
        Set(ByVal Value As T)
            _Value = Value
        End Set
    End Property

    Public Sub New(ByVal display As String, ByVal value As T)
        Me.Display = display
        Me.Value = value
    End Sub

    Public Overrides Function ToString() As String
        Return Me.Display
    End Function
End Class

End Namespace
