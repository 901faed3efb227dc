' Plain data classes describe a toolbox as nested lists: a toolbox holds groups, each group holds
' elements, and an element pairs a type with a graphical object and an image; none of them has
' logic.
Imports Braretix.Gpl.Model.Shapes

Namespace Panes
    Public Class ToolboxGroupInfo
        Public Sub New()
        End Sub

        Public Property Name As String
        Public Property Expanded As Boolean
        Public ReadOnly Property Elements As New List(Of ToolboxElementInfo)
    End Class

    Public Class ToolboxElementInfo


        Public Property Name As String
        Public Property Type As Type
        Public Property BaseInstance As IGraphicalObject

        Public Property Image As Image
    End Class

    Public Class ToolboxInfo
        Public Sub New()
        End Sub

        Public Property Name As String
        Public Property Description As String
        Public Property FileName As String
        Public Property XmlContent As String
        ''' <summary>
        ''' Created empty with each instance; callers fill it in place, since the property cannot be
        ''' reassigned.
        ''' </summary>
        Public ReadOnly Property Groups As New List(Of ToolboxGroupInfo)
        Public Property FileVersion As Version
    End Class

End Namespace
