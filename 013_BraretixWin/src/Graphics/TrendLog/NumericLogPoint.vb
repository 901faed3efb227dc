' A LogPoint whose X is a plain number; the display text formats X directly, and copies stay
' numeric.
Namespace Graphics.TrendLog
  Public Class NumericLogPoint
    Inherits LogPoint

#Region " Constructor "
    Public Sub New(ByVal x As Single, ByVal y As Single)
      MyBase.New(x, y)
    End Sub

#Region " Overriden functions "
    Public Overrides Function GetDisplayName(ByVal format As String) As String
      Return Me.X.ToString(format)
    End Function

    Public Overrides Function CopyTo(x As Single, y As Single) As LogPoint
      Return New NumericLogPoint(x, y)
    End Function

#End Region

#End Region

  End Class
End Namespace
