''' <summary>
''' A dialog that reads two values and closes with DialogResult OK only when both TextBoxMinValue
''' and TextBoxMaxValue hold numeric text. GetStartValue and GetLength convert those boxes through
''' Double to Single, so calling them after OK avoids converting non-numeric text. The first change
''' to the min box selects it once.
''' </summary>
Public Class SelectNumericDataRange

    Private m_Loaded As Boolean = False

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Public Function GetStartValue() As Single
        Return CSng(CDbl(TextBoxMinValue.Text))
    End Function
    Public Function GetLength() As Single
        Return CSng(CDbl(TextBoxMaxValue.Text))
    End Function

    Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click
        If Not IsNumeric(TextBoxMinValue.Text) Then
            Return
        End If
        If Not IsNumeric(TextBoxMaxValue.Text) Then
            Return
        End If

        DialogResult = Windows.Forms.DialogResult.OK
        Close()
    End Sub
    Private Sub TextBoxStartValue_TextChanged(sender As Object, e As EventArgs) Handles TextBoxMinValue.TextChanged
        If m_Loaded Then
            Return
        End If

        m_Loaded = True
        TextBoxMinValue.Select()
    End Sub

End Class
