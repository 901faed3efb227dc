' Hosts one EventControl per feel as the in-place editor for an event property. The constructor
' creates it and adds it to the grid's internal controls. ShowControl and MoveControl both lay it
' over the value cell and bind it to the property being edited.
Imports VisualHint.SmartPropertyGrid
Imports System.Drawing

Namespace PropertyGrid
Public Class EventFeel

    Inherits PropertyFeel

    Private _Control As EventControl

    Public Property Control() As EventControl
        Get
            Return _Control
        End Get
        Set(ByVal Value As EventControl)
            _Control = Value
        End Set
    End Property

    Public Sub New(ByVal grid As VisualHint.SmartPropertyGrid.PropertyGrid)
        MyBase.New(grid)
        Me.Control = New EventControl(grid)
        grid.InternalGrid.Controls.Add(Me.Control)
    End Sub

    Public Overrides Function ShowControl(ByVal valueRect As Rectangle, ByVal propEnum As PropertyEnumerator) As System.Windows.Forms.Control
        ' Placed 1 pixel below the cell top, 1 above its bottom and 2 short of its right edge.
        Me.Control.Bounds = New Rectangle(valueRect.X, valueRect.Y + 1, valueRect.Width - 2, valueRect.Height - 2)
        Me.Control.OwnerPropertyEnumerator = propEnum
        Me.Control.Visible = True
        Return Me.Control
    End Function

    Public Overrides Sub MoveControl(ByVal valueRect As Rectangle, ByVal propEnum As PropertyEnumerator)
        Me.ShowControl(valueRect, propEnum)
    End Sub

End Class

End Namespace
