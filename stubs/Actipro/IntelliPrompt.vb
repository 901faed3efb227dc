' Stand-in for Actipro SyntaxEditor's IntelliPrompt (ActiproSoftware.Windows.Controls.SyntaxEditor
' .IntelliPrompt and .IntelliPrompt.Implementation): completion items with their descriptions,
' and the completion list the editor shows under the caret.

Namespace ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt

    Public Enum CommonImage
        AssemblyReference
        ClassPrivate
        ClassPublic
        ConstantPrivate
        ConstantPublic
        EnumerationPublic
        EnumerationItemPublic
        EventPublic
        FieldPrivate
        FieldPublic
        InterfacePublic
        Keyword
        MethodPrivate
        MethodPublic
        NamespacePublic
        OperatorPublic
        PropertyPrivate
        PropertyPublic
        StructurePublic
    End Enum

    Public Interface IContentProvider
        Function GetContent() As Object
    End Interface

    Public Interface IImageSourceProvider
        ReadOnly Property Image As CommonImage
    End Interface

End Namespace

Namespace ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt.Implementation

    ''' <summary>Holds an HTML fragment shown as an item's or token's description.</summary>
    Public Class HtmlContentProvider
        Implements IContentProvider

        Public Sub New(htmlSnippet As String)
            Me.HtmlSnippet = htmlSnippet
        End Sub

        Public ReadOnly Property HtmlSnippet As String

        Public Function GetContent() As Object Implements IContentProvider.GetContent
            Return Me.HtmlSnippet
        End Function

        ''' <summary>The fragment with its tags and entities taken out.</summary>
        Public Function GetPlainText() As String
            Dim text As String = System.Text.RegularExpressions.Regex.Replace(If(Me.HtmlSnippet, String.Empty), "<br\s*/?>", vbCrLf, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            text = System.Text.RegularExpressions.Regex.Replace(text, "<[^>]*>", String.Empty)
            Return System.Net.WebUtility.HtmlDecode(text)
        End Function
    End Class

    Public Class CommonImageSourceProvider
        Implements IImageSourceProvider

        Public Sub New(image As CommonImage)
            Me.Image = image
        End Sub

        Public ReadOnly Property Image As CommonImage Implements IImageSourceProvider.Image
    End Class

    Public Class CompletionItem
        Public Sub New(text As String, imageSourceProvider As IImageSourceProvider, descriptionProvider As IContentProvider, autoCompletePreText As String, autoCompletePostText As String)
            Me.Text = text
            Me.ImageSourceProvider = imageSourceProvider
            Me.DescriptionProvider = descriptionProvider
            Me.AutoCompletePreText = autoCompletePreText
            Me.AutoCompletePostText = autoCompletePostText
        End Sub

        Public Sub New(text As String, imageSourceProvider As IImageSourceProvider)
            Me.New(text, imageSourceProvider, Nothing, text, String.Empty)
        End Sub

        Public ReadOnly Property Text As String
        Public ReadOnly Property ImageSourceProvider As IImageSourceProvider
        Public ReadOnly Property DescriptionProvider As IContentProvider
        Public ReadOnly Property AutoCompletePreText As String
        Public ReadOnly Property AutoCompletePostText As String

        Public Overrides Function ToString() As String
            Return Me.Text
        End Function
    End Class

    ''' <summary>
    ''' The completion list: Open shows the items under the caret of the editor; Enter, Tab or a
    ''' double click replaces the word before the caret with the chosen item, Escape closes it.
    ''' </summary>
    Public Class CompletionSession

        Private m_Popup As ToolStripDropDown
        Private m_List As ListBox
        Private m_Editor As Global.ActiproSoftware.Windows.Controls.SyntaxEditor.SyntaxEditor

        Public ReadOnly Property Items As New List(Of CompletionItem)

        Public ReadOnly Property IsOpen As Boolean
            Get
                Return m_Popup IsNot Nothing AndAlso m_Popup.Visible
            End Get
        End Property

        Public ReadOnly Property SelectedItem As CompletionItem
            Get
                If m_List Is Nothing Then Return Nothing
                Return TryCast(m_List.SelectedItem, CompletionItem)
            End Get
        End Property

        Public Sub Open(editor As Global.ActiproSoftware.Windows.Controls.SyntaxEditor.SyntaxEditor)
            Me.Close()
            If Me.Items.Count = 0 Then Return
            m_Editor = editor
            m_List = New ListBox With {.IntegralHeight = False, .Width = 220, .Height = Math.Min(200, (Me.Items.Count + 1) * 16)}
            m_List.Items.AddRange(Me.Items.OrderBy(Function(i) i.Text, StringComparer.OrdinalIgnoreCase).ToArray())
            Dim word As String = editor.WordBeforeCaret()
            For i As Integer = 0 To m_List.Items.Count - 1
                If CType(m_List.Items(i), CompletionItem).Text.StartsWith(word, StringComparison.OrdinalIgnoreCase) Then
                    m_List.SelectedIndex = i
                    Exit For
                End If
            Next
            If m_List.SelectedIndex < 0 Then m_List.SelectedIndex = 0
            AddHandler m_List.DoubleClick, Sub() Me.Commit()
            AddHandler m_List.KeyDown, AddressOf List_KeyDown
            m_Popup = New ToolStripDropDown With {.AutoClose = True, .Padding = Padding.Empty}
            m_Popup.Items.Add(New ToolStripControlHost(m_List) With {.Margin = Padding.Empty, .Padding = Padding.Empty, .AutoSize = False, .Size = m_List.Size})
            Dim caret As Point = editor.GetPositionFromCharIndex(Math.Max(0, editor.SelectionStart))
            m_Popup.Show(editor, New Point(caret.X, caret.Y + editor.Font.Height + 2))
            m_List.Focus()
        End Sub

        Private Sub List_KeyDown(sender As Object, e As KeyEventArgs)
            Select Case e.KeyCode
                Case Keys.Enter, Keys.Tab
                    e.Handled = True
                    Me.Commit()
                Case Keys.Escape
                    e.Handled = True
                    Me.Close()
            End Select
        End Sub

        Public Sub Commit()
            Dim item As CompletionItem = Me.SelectedItem
            Dim editor As Global.ActiproSoftware.Windows.Controls.SyntaxEditor.SyntaxEditor = m_Editor
            Me.Close()
            If item IsNot Nothing AndAlso editor IsNot Nothing Then
                ' The pre and post text are inserted as one string, so the caret ends after both;
                ' SyntaxEditor instead leaves the caret between the pre text and the post text.
                editor.ReplaceWordBeforeCaret(item.AutoCompletePreText & item.AutoCompletePostText)
                editor.Focus()
            End If
        End Sub

        Public Sub Close()
            If m_Popup IsNot Nothing Then
                m_Popup.Close()
                m_Popup.Dispose()
                m_Popup = Nothing
            End If
        End Sub
    End Class

End Namespace
