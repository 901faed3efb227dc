''' <summary>
''' A dialog for entering a number, which closes with DialogResult OK only when IsDataValid accepts
''' the text and otherwise stays open silently. IsDataValid rejects empty or non-numeric text and
''' requires Minimum &lt;= value &lt;= Maximum. With the default Minimum of 100, entering 99 keeps
''' the dialog open while 100 passes. Derived classes may override the check, and the first text
''' change selects the number box once.
''' </summary>
Public Class SelectNumber


    Private m_Loaded As Boolean = False

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub


    Public Property Minimum As Single = 100

    Public Property Maximum As Single = Single.MaxValue

    Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click
        If Not IsDataValid() Then
            Return
        End If
        DialogResult = Windows.Forms.DialogResult.OK
        Close()
    End Sub
    Private Sub TextBoxNumber_TextChanged(sender As Object, e As EventArgs) Handles TextBoxNumber.TextChanged
        If m_Loaded Then
            Return
        End If

        m_Loaded = True
        TextBoxNumber.Select()
    End Sub

    Public Sub SetLabel(value As String)
        Me.LabelNumber.Text = value
    End Sub

    Public Sub SetMessage(value As String)
        Me.LabelMessage.Text = value
    End Sub

    Protected Overridable Function IsDataValid() As Boolean
        If String.IsNullOrEmpty(TextBoxNumber.Text) OrElse Not IsNumeric(TextBoxNumber.Text) Then
            Return False
        End If
        Dim num As Double = CDbl(TextBoxNumber.Text)
        If num >= Minimum AndAlso num <= Maximum Then
            Return True
        End If

        Return False
    End Function
End Class
