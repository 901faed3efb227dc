' Dialog that loads an expression's text into a JavaScript editor and registers the expression
' handler's parameters as the editor's external variables. Expression returns the edited text
' after OK or Cancel sets DialogResult.
Imports Braretix.Win.JavaScript.Language.JavaScriptTokenComparer

Namespace PropertyGrid

    Public Class DialogExpression

        Public ReadOnly Property Expression As String
            Get
                Return Me.JavaScriptEditor1.Text
            End Get
        End Property

        Public Sub New(expressionProperty As Braretix.Shared.Properties.IExpressionProperty)

            Me.InitializeComponent()

            Me.JavaScriptEditor1.Text = String.Empty

            If expressionProperty.Expression IsNot Nothing AndAlso Not String.IsNullOrEmpty(expressionProperty.Expression.Text) Then
                ' Turns LF into CRLF for the editor; a null Expression or empty text leaves the
                ' editor blank.
                Me.JavaScriptEditor1.Text = expressionProperty.Expression.Text.Replace(vbLf, vbCrLf)
            End If

            For Each parameter As KeyValuePair(Of String, Object) In expressionProperty.ExpressionHandler.Parameters
                ' Goes through the KeyValuePair Add, which also flattens nested parameter
                ' dictionaries; a repeated name throws.
                Me.JavaScriptEditor1.ExternalVariables.Add(parameter)
            Next


        End Sub

        Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End Sub

        Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End Sub

    End Class

End Namespace
