' Applies a fixed colour palette to an Office2007StateButton. Each of the eleven colour fields is
' copied onto the matching button property, covering the normal, hover and pressed states plus the
' glow. Any other value, or Nothing, is ignored.
Imports Braretix.Win.Controls

''' <summary>
''' Action used to change glowing color for the specified button.
''' </summary>
Public Class Office2007ButtonManager
    Inherits Action

#Region "Fields"

    ''' <summary>
    ''' Normal-state colours: the three fills share one light gray, and the border is pure white.
    ''' </summary>
    Private m_ButtonColor As Color = Color.FromArgb(240, 240, 240)
    Private m_BaseColor As Color = Color.FromArgb(240, 240, 240)
    Private m_HighLightColor As Color = Color.FromArgb(240, 240, 240)
    Private m_BorderColor As Color = Color.FromArgb(255, 255, 255)

    ''' <summary>
    ''' All three hover colours use the same opaque light blue, so the hover layers look identical
    ''' to each other.
    ''' </summary>
    Private m_HoverButtonColor As Color = Color.FromArgb(255, 214, 227, 246)
    Private m_HoverBaseColor As Color = Color.FromArgb(255, 214, 227, 246)
    Private m_HoverHighLightColor As Color = Color.FromArgb(255, 214, 227, 246)
    ''' <summary>
    ''' Pressed colours use a darker opaque blue, the same value as the glow colour.
    ''' </summary>
    Private m_PressedButtonColor As Color = Color.FromArgb(255, 179, 208, 250)
    Private m_PressedBaseColor As Color = Color.FromArgb(255, 179, 208, 250)
    Private m_PressedHighLightColor As Color = Color.FromArgb(255, 179, 208, 250)

    Private m_GlowColor As Color = Color.FromArgb(255, 179, 208, 250)

#End Region

#Region "Methods"

    Public Overrides Sub Execute(ByVal value As Object,
                                 ByVal ParamArray params() As Object)

        ' Values of any other type are skipped silently rather than raising an error.
        If value IsNot Nothing AndAlso TypeOf value Is Office2007StateButton Then
            Dim btn As Office2007StateButton = DirectCast(value, Office2007StateButton)
            btn.ButtonColor = m_ButtonColor
            btn.BaseColor = m_BaseColor
            btn.HighlightColor = m_HighLightColor
            btn.BorderColor = m_BorderColor

            btn.HoverButtonColor = m_HoverButtonColor
            btn.HoverBaseColor = m_HoverBaseColor
            btn.HoverHighlightColor = m_HoverHighLightColor

            btn.PressedButtonColor = m_PressedButtonColor
            btn.PressedBaseColor = m_PressedBaseColor
            btn.PressedHighlightColor = m_PressedHighLightColor

            btn.GlowColor = m_GlowColor
        End If

    End Sub

#End Region

End Class
