' Builds a tree of JavaScript completion entries from nested XML "object" elements, with each node
' a sorted dictionary of its children keyed by name. The constructor recurses into child elements,
' and every named node registers itself in the FlatList of each ancestor. Each node also carries
' HTML help content and an IntelliPrompt CompletionItem.
Imports ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt
Imports ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt.Implementation
Imports System.Xml

Namespace JavaScript.Editor
    Public Class BuiltInObject
        Inherits SortedDictionary(Of String, BuiltInObject)

        Private m_html As HtmlContentProvider
        Private m_Complete As CompletionItem
        ''' <summary>  
        ''' Complete list (flat list)
        ''' </summary>
        ''' <remarks></remarks>
        Public ReadOnly FlatList As New SortedDictionary(Of String, BuiltInObject)
        Private m_Parent As BuiltInObject
        ''' <summary>
        ''' Dotted path beginning with a dot, extended with each ancestor's name, for example
        ''' ".root.window.Math".
        ''' </summary>
        Private m_FlatKey As String
        Private m_Instance As Boolean
        Public Property Name As String
        Public ReadOnly Property CompletionItem As CompletionItem
            Get
                Return Me.m_Complete
            End Get
        End Property

        Public ReadOnly Property Instance As Boolean
            Get
                Return Me.m_Instance
            End Get
        End Property

        Public ReadOnly Property HtmlContentProvider As HtmlContentProvider
            Get
                Return Me.m_html
            End Get
        End Property

        Public ReadOnly Property Parent As BuiltInObject
            Get
                Return Me.m_Parent
            End Get
        End Property
        Public Property Type As String = ""

        ''' <summary>
        ''' The parent must be stored before SetFlatKey runs, because SetFlatKey walks upward
        ''' through Parent. An element not named "object" gets no name, help or completion item, but
        ''' its child objects are still loaded.
        ''' </summary>
        Public Sub New(xNode As XmlNode, ByVal parent As BuiltInObject)
            Me.m_Parent = parent
            Dim html As String
            Dim completionkey As String
            Try
                If xNode.Name = "object" Then
                    Me.Name = xNode.Attributes("name").Value
                    If xNode.Attributes("type") IsNot Nothing Then
                        Me.Type = xNode.Attributes("type").Value
                    End If
                    Me.SetFlatKey()
                    ' Whitespace and line breaks are stripped from the help HTML; for example "a "
                    ' + CR LF + "  b" becomes "a   b" and then "a b".
                    Dim str() As String = {vbCr, vbLf, vbTab, "  "}
                    html = xNode.SelectSingleNode("html").InnerXml.Trim
                    For Each s As String In str
                        While html.Contains(s)
                            html = html.Replace(s, "")
                        End While
                    Next
                    Me.m_html = New HtmlContentProvider(html)
                    completionkey = Me.Name
                    Dim complete As XmlNode = xNode.SelectSingleNode("complete")
                    ' The inserted text defaults to the display name unless a "complete" element
                    ' overrides it.
                    If complete IsNot Nothing Then
                        completionkey = complete.InnerText
                    End If
                    ' The "img" attribute must name a CommonImage member, otherwise Enum.Parse
                    ' throws and the catch below rethrows the error with the object's name.
                    Me.m_Complete = New CompletionItem(Me.Name, New CommonImageSourceProvider(CType([Enum].Parse(GetType(CommonImage), xNode.Attributes("img").Value), CommonImage)), Me.m_html, completionkey, "")
                    Dim instanceAttribut As XmlAttribute
                    instanceAttribut = xNode.Attributes("instance")
                    If instanceAttribut Is Nothing Then
                        Me.m_Instance = False
                    Else
                        ' Only the exact value "y" marks an instance; any other value, or no
                        ' attribute, gives False.
                        Me.m_Instance = instanceAttribut.Value = "y"
                    End If
                End If
            Catch ex As Exception
                Throw New Exception(String.Format("XML Exception for BuiltInObject '{0}'.", xNode.Attributes("name").Value), ex)
            End Try
            ' Children are built after this node's own fields, so their SetFlatKey sees this
            ' node's Name. A duplicate child name makes Add throw.
            For Each n As XmlNode In xNode.SelectNodes("object")
                Me.Add(n.Attributes("name").Value, New BuiltInObject(n, Me))
            Next

        End Sub

        ''' <summary>
        ''' For Math under window, the key is first ".Math", then ".window.Math", and "window.Math"
        ''' is added to window's FlatList. Each further ancestor receives the longer path, so each
        ''' key includes the owning ancestor's own name. A repeated key makes Add throw.
        ''' </summary>
        Private Sub SetFlatKey()
            Me.m_FlatKey = "." & Me.Name
            Dim parent As BuiltInObject = Me.m_Parent
            While parent IsNot Nothing
                Me.m_FlatKey = "." & parent.Name & Me.m_FlatKey
                Dim key As String = StringHelper.TrimCharactersLeft(Me.m_FlatKey, New Char() {"."c})
                parent.FlatList.Add(key, Me)
                parent = parent.Parent
            End While
        End Sub

    End Class
End Namespace
