Namespace Toolboxes
    ''' <summary>
    ''' Represents a group in a toolbox, that is to say a list of objects.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class ToolboxGroup

#Region "Properties"

        ''' <summary>
        ''' Name of this group.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Name As String

        ''' <summary>
        ''' Determines if the group is expanded.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Expanded As Boolean

        ''' <summary>
        ''' Elements contained in this group.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Elements As List(Of ToolboxElement)

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Initializes a new instance of ToolboxGroup.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()
            ' Created once; the read-only property keeps the list identity fixed, so callers
            ' change its contents only.
            Elements = New List(Of ToolboxElement)
        End Sub

#End Region

    End Class
End Namespace
