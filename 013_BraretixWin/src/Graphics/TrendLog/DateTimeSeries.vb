' A series that only takes DateTimeLogPoint values through Add and marks a gap by appending a
' NaN-valued point stamped with the current time, not a time derived from the last point.
Imports System.Drawing

Namespace Graphics.TrendLog
  Public Class DateTimeSeries
    Inherits Series

    #Region " Constructeur "
    Public Sub New(owner As TrendLogManager, vertical As VerticalAxisInfo, horizontal As HorizontalAxisInfo, mode As SeriesLineStyle, name As String, color As Color)
      MyBase.New(owner, vertical, horizontal, mode, name, color)
    End Sub
    #End Region

    Public Shadows Sub Add(ByVal value As DateTimeLogPoint)
      AddPoint(value)
    End Sub

    Friend Overloads Overrides Sub AddInvalidPoint()
      AddPoint(New DateTimeLogPoint(Date.Now, Single.NaN))
    End Sub
  End Class
End Namespace
