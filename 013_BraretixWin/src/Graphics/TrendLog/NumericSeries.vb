' A series that only accepts NumericLogPoint values and marks gaps with a NaN point extrapolated
' from the last interval.
Imports System.Drawing

Namespace Graphics.TrendLog
  Public Class NumericSeries
    Inherits Series

#Region " Constructeur "
    Public Sub New(owner As TrendLogManager, vertical As VerticalAxisInfo, horizontal As HorizontalAxisInfo, mode As SeriesLineStyle, name As String, color As Color)
      MyBase.New(owner, vertical, horizontal, mode, name, color)
    End Sub
#End Region

    Public Shadows Sub Add(ByVal value As NumericLogPoint)
      AddPoint(value)
    End Sub

    Friend Overloads Overrides Sub AddInvalidPoint()
      ' Two points are needed to measure the last step; with last X values 8 and 10 the NaN point
      ' lands at 10 + 2 / 2 = 11. With fewer points nothing is added.
      If Me.Count > 1 Then
        MyBase.AddPoint(New NumericLogPoint(Me(Count - 1).X + (Me(Count - 1).X - Me(Count - 2).X) / 2, Single.NaN))
      End If
    End Sub
  End Class
End Namespace
