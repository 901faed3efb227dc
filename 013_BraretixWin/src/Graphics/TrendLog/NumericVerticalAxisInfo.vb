' Formats numeric values for a vertical trend-log axis. Values that Manager.IsValid accepts are
' formatted through AxisInfo.GetFormatedValue using the axis settings' precision and format. Any
' other value falls back to its plain ToString text.
Imports Braretix.Win.Tools

Namespace Graphics.TrendLog
	Public Class NumericVerticalAxisInfo
		Inherits VerticalAxisInfo

#Region " Constructor"
		Friend Sub New(owner As TrendLogManager, name As String, color As Color, lineColor As Color, font As Font, startValue As Single, valueLength As Single)
			MyBase.New(owner, name, color, lineColor, font, startValue, valueLength)
		End Sub

		''' <summary>
		''' Takes the line color from the owner's BackLineColor, so the owner must not be Nothing.
		''' </summary>
		Public Sub New(owner As TrendLogManager, name As String, color As Color, font As Font, startValue As Single, valueLength As Single)
			Me.New(owner, name, color, owner.BackLineColor, font, startValue, valueLength)
		End Sub
#End Region

#Region " Public Overriden Method(s)"
		''' <summary>
		''' Returns a two-element array whose second entry is always empty.
		''' </summary>
		Public Overrides Function GetValueName(value As Single) As String()
			If Manager.IsValid(value) Then
				Return {AxisInfo.GetFormatedValue(value, Me.Settings.Precision, Me.Settings.Format), ""}
			End If
			Return {value.ToString, ""}
		End Function
	  Public Overrides Function GetValueName(value As Single, precision As Integer) As String
			If Manager.IsValid(value) Then
				' The requested precision is added to the axis precision. For example, settings
				' precision 1 with precision 2 formats with 3.
				Return AxisInfo.GetFormatedValue(value, precision + Me.Settings.Precision, Me.Settings.Format)
		  Else
		    Return value.ToString
		  End If
		End Function


	  Public Overrides Function GetValueFullName(value As Single) As String
			' Uses two digits more than the axis precision.
			Return GetValueName(value, 2)
		End Function

#End Region

	End Class
End Namespace
