Imports System.ComponentModel

Partial Class PropertyEditor

    Private m_EditionForeColor As Color = Color.Empty
    Private m_EditionBackColor As Color = Color.Empty

    ''' <summary>
    ''' Gets or sets the fore color of the editing control; Color.Empty keeps its default color.
    ''' </summary>
    <Category("Braretix"), Description("Defines the fore color of the editing control.")> _
    Public Property EditionForeColor As Color
        Get
            Return m_EditionForeColor
        End Get
        Set(value As Color)
            m_EditionForeColor = value
            ApplyEditionColors()
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the back color of the editing control; Color.Empty keeps its default color.
    ''' </summary>
    <Category("Braretix"), Description("Defines the back color of the editing control.")> _
    Public Property EditionBackColor As Color
        Get
            Return m_EditionBackColor
        End Get
        Set(value As Color)
            m_EditionBackColor = value
            ApplyEditionColors()
        End Set
    End Property

    ''' <summary>
    ''' Gives the active control the edition colors. Editors call it when they build their controls.
    ''' </summary>
    Protected Sub ApplyEditionColors()
        Dim control As Control = Me.GetActiveControl()
        If control Is Nothing Then Return

        If Not m_EditionForeColor.IsEmpty Then control.ForeColor = m_EditionForeColor
        If Not m_EditionBackColor.IsEmpty Then control.BackColor = m_EditionBackColor
    End Sub

End Class
