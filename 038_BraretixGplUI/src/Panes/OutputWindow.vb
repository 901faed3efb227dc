' Derives from RichTextBox for an output pane and adds a private string property backed by a
' field. Its font-change and size-change handlers take no action, so display and editing come from
' RichTextBox.
Imports Infragistics.Win

Namespace Panes


    Public Class OutputWindow
        Inherits RichTextBox


        Public Sub New()
        End Sub

        Private _RtfContent As String
        Private Property RtfContent() As String
            Get
                Return _RtfContent
            End Get
            Set(ByVal Value As String)
                _RtfContent = Value
            End Set
        End Property


        Private Sub RichTextBox_FontChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.FontChanged

        End Sub

        Private Sub OutputWindow_SizeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.SizeChanged

        End Sub

    End Class
End Namespace
