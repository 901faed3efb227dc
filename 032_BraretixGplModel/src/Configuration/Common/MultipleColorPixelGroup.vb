' A pixel group with its own list of colors. It is written as a zero byte, a count byte, then one
' palette index byte per color.
Imports System.Drawing

Namespace Configuration.Common
	Public Class MultipleColorPixelGroup
		Inherits PixelColorGroup

		Private m_Colors As List(Of Color)

		Public ReadOnly Property Colors() As List(Of Color)
			Get
				Return Me.m_Colors
			End Get
		End Property

		Public Sub New()
			Me.m_Colors = New List(Of Color)
		End Sub

		Public Overrides Sub WriteToStream(ByVal stream As System.IO.Stream, ByVal palette As List(Of Color))
			stream.WriteByte(0)
			stream.WriteByte(CByte(Me.Colors.Count))
			For Each pixelColor As Color In Me.Colors
				' IndexOf returns -1 for a color not in the palette, and CByte(-1) throws
				' OverflowException; a count above 255 fails the same way.
				stream.WriteByte(CByte(palette.IndexOf(pixelColor)))
			Next
		End Sub
	End Class
End Namespace
