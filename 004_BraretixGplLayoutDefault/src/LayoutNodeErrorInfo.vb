''' <summary>
''' Holds one layout-tree error: the constructor sets the owning node, name, description and path,
''' while the failing property, its exception and the unknown-variable flag are optional and set
''' afterwards.
''' </summary>
Public Class LayoutNodeErrorInfo
    Public Property Name As String
    Public Property Description As String
    Public Property Path As String
    Public Property Owner As Documents.LayoutTree.IDefaultLayoutTreeNode
    Public Property PropertyInError As Object
    Public Property [Error] As Exception
    Public Property IsUnknownVariable As Boolean

    Public Sub New(owner As Documents.LayoutTree.IDefaultLayoutTreeNode, ByVal name As String, ByVal description As String, ByVal path As String)
        Me.Owner = owner
        Me.Name = name
        Me.Description = description
        Me.Path = path
    End Sub
End Class
