' Carries the grid row and the link column for a single link click, and reads the resource wrapper
' back from the row's Tag.
Imports System.Windows.Forms

Namespace UIPlatforms.ResourceViewers

    ''' <summary>
    ''' Linkcliked event args
    ''' </summary>
    Public Class LinkClickedEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' Column
        ''' </summary>
        Private m_Column As LinkGridColumn

        ''' <summary>
        ''' Grid View Row
        ''' </summary>
        Private m_Row As DataGridViewRow

        Public ReadOnly Property Column As LinkGridColumn
            Get
                Return Me.m_Column
            End Get
        End Property

        Public ReadOnly Property Row As DataGridViewRow
            Get
                Return Me.m_Row
            End Get
        End Property

        Public ReadOnly Property ResourceWrapper As ResourceWrapper
            Get
                ' Row.Tag must hold a ResourceWrapper or Nothing. Any other type throws
                ' InvalidCastException when this property is read.
                Return CType(Me.m_Row.Tag, ResourceWrapper)
            End Get
        End Property

        ''' <summary>
        ''' Constructor
        ''' </summary>
        Public Sub New(row As DataGridViewRow, column As ResourceGridColumn)
            Me.m_Row = row
            ' The parameter is typed as ResourceGridColumn but cast to LinkGridColumn, so passing
            ' any other column type throws here, at construction.
            Me.m_Column = CType(column, LinkGridColumn)
        End Sub

    End Class

End Namespace
