' Holds one code library node, set when the object is built and exposed only through a read-only
' property, so it cannot be changed afterward.
Imports Braretix.Gpl.Model.CodeLibrary
Namespace Panes.CodeLibrary
Public Class CodeLibraryDragInfo
    Private m_CodeLibraryNode As CodeLibraryNode
    Public ReadOnly Property CodeLibraryNode As CodeLibraryNode
        Get
            Return Me.m_CodeLibraryNode
        End Get
    End Property
    Public Sub New(ByVal codeLibraryNode As CodeLibraryNode)

        ' The argument is stored as given, including Nothing.
        Me.m_CodeLibraryNode = codeLibraryNode
    End Sub
End Class
End Namespace
