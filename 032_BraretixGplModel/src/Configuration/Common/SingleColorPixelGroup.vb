' A run of same-colored pixels, written as two bytes: the pixel count and the color's index in the
' palette.
Imports System.IO

Namespace Configuration.Common
    Public Class SingleColorPixelGroup
        Inherits PixelColorGroup

        Public Property Color As Color
            Get
                Return m_Color
            End Get
            Set(value As Color)
                m_Color = value
            End Set
        End Property

        Private m_Color As Color

        Public Property PixelCount As Integer
            Get
                Return m_PixelCount
            End Get
            Set(value As Integer)
                m_PixelCount = value
            End Set
        End Property

        Private m_PixelCount As Integer

        Public Sub New(color As Color, pixelCount As Integer)
            m_Color = color
            m_PixelCount = pixelCount
        End Sub

        Public Overrides Sub WriteToStream(stream As Stream, palette As List(Of Color))
            ' A count above 255, or a color missing from the palette (IndexOf gives -1), makes
            ' CByte throw OverflowException, so the palette must contain every color used.
            stream.WriteByte(CByte(PixelCount))
            stream.WriteByte(CByte(palette.IndexOf(Color)))
        End Sub

    End Class
End Namespace
