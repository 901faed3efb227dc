' Supplies the in-place editors for expression properties in the grid. BaseExpressionFeel creates
' one BaseExpressionControl per feel, hosts it in the grid's internal controls, and lays it over
' the value cell when shown or moved. The boolean and colour feels let the base constructor run,
' then swap that control for their own editor.
Imports VisualHint.SmartPropertyGrid
Imports System.Drawing

Namespace PropertyGrid

Public Class BaseExpressionFeel

    Inherits PropertyFeel

    Private _Control As BaseExpressionControl

    Public Property Control() As BaseExpressionControl
        Get
            Return Me._Control
        End Get
        Set(ByVal Value As BaseExpressionControl)
            Me._Control = Value
        End Set
    End Property

    Public Sub New(ByVal grid As VisualHint.SmartPropertyGrid.PropertyGrid)
        MyBase.New(grid)
        Me.Control = New BaseExpressionControl(grid)
        grid.InternalGrid.Controls.Add(Me.Control)
    End Sub

    Public Overrides Function ShowControl(ByVal valueRect As Rectangle, ByVal propEnum As PropertyEnumerator) As System.Windows.Forms.Control
        ' Placed 1 pixel below the cell top and 1 above its bottom, at full cell width.
        Me.Control.Bounds = New Rectangle(valueRect.X, valueRect.Y + 1, valueRect.Width, valueRect.Height - 2)
        Me.Control.OwnerPropertyEnumerator = propEnum
        Me.Control.Visible = True
        Return Me.Control
    End Function

    Public Overrides Sub MoveControl(ByVal valueRect As Rectangle, ByVal propEnum As PropertyEnumerator)
        Me.ShowControl(valueRect, propEnum)
    End Sub

End Class

Public Class BooleanExpressionFeel

    Inherits BaseExpressionFeel

    Public Sub New(ByVal grid As VisualHint.SmartPropertyGrid.PropertyGrid)
        ' The base constructor has already created and added a plain BaseExpressionControl. It is
        ' removed and disposed, and Control is pointed at the list, which is added in its place.
        MyBase.New(grid)
        grid.InternalGrid.Controls.Remove(Me.Control)
        Me.Control.Dispose()
        Dim li As New ListExpressionControl(Of Boolean)(grid)
        ' GetValueForEditor finds items by the value's text, so a True value gives "True" and
        ' selects index 0.
        li.AddItem(New ExpressionListItem(Of Boolean)("True", True))
        li.AddItem(New ExpressionListItem(Of Boolean)("False", False))
        Me.Control = li
        grid.InternalGrid.Controls.Add(Me.Control)
    End Sub

End Class

Public Class ColorExpressionFeel

    Inherits BaseExpressionFeel

    Public Sub New(ByVal grid As VisualHint.SmartPropertyGrid.PropertyGrid)
        MyBase.New(grid)
        ' Same swap as the boolean feel, with a ColorExpressionControl as the editor.
        grid.InternalGrid.Controls.Remove(Me.Control)
        Me.Control.Dispose()
        Me.Control = New ColorExpressionControl(grid)
        grid.InternalGrid.Controls.Add(Me.Control)
    End Sub

    Public Overrides Function ShowControl(ByVal valueRect As Rectangle, ByVal propEnum As PropertyEnumerator) As System.Windows.Forms.Control
        ' Two pixels wider than the cell, unlike the base feel, so the editor runs past the cell's
        ' right edge.
        Me.Control.Bounds = New Rectangle(valueRect.X, valueRect.Y + 1, valueRect.Width + 2, valueRect.Height - 2)
        Me.Control.OwnerPropertyEnumerator = propEnum
        Me.Control.Visible = True
        Return Me.Control
    End Function

    Public Overrides Sub MoveControl(ByVal valueRect As Rectangle, ByVal propEnum As PropertyEnumerator)
        Me.ShowControl(valueRect, propEnum)
    End Sub

End Class

End Namespace
