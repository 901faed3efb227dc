Imports System.ComponentModel
Imports System.Drawing.Design
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Win.Forms

Namespace UIPlatforms
''' <summary>
''' Property grid editor of a text shape's text: the text is edited in an input dialog.
''' </summary>
Public Class TextEditor
    Inherits UITypeEditor

    Public Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
        Return UITypeEditorEditStyle.Modal
    End Function

    Public Overrides Function EditValue(ByVal context As ITypeDescriptorContext, ByVal provider As IServiceProvider, ByVal value As Object) As Object
        Dim shape As TextShape = TryCast(context.Instance, TextShape)
        If shape Is Nothing Then
            Return value
        End If
        Return EditValue(shape)
    End Function

    ''' <summary>
    ''' Returns the text entered, or the shape's current text when the dialog is cancelled.
    ''' </summary>
    Public Overloads Function EditValue(ByVal shape As TextShape) As String
        Dim newText As String = Nothing
        If InputDialog.GetData(Of String)("Text", "Text:", newText, shape.Text) Then
            Return newText
        End If
        Return shape.Text
    End Function

End Class
End Namespace
