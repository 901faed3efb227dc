Imports System.ComponentModel

Namespace Wizard
    ' Title and page description text colors and the buttons' flat mode, set by the lexicon tool's wizard.
    Partial Public Class WizardManager

        <Description("The color of the title text."), Category("Braretix")>
        Public Property TitleColor() As Color
            Get
                Return m_TitleLabel.ForeColor
            End Get
            Set(ByVal value As Color)
                m_TitleLabel.ForeColor = value
            End Set
        End Property

        <Description("The color of the page description text."), Category("Braretix")>
        Public Property PageDescriptionColor() As Color
            Get
                Return m_PageDescriptionLabel.ForeColor
            End Get
            Set(ByVal value As Color)
                m_PageDescriptionLabel.ForeColor = value
            End Set
        End Property

        <Description("Whether the Previous, Next and Cancel buttons are drawn flat."), DefaultValue(False), Category("Braretix")>
        Public Property UseFlatMode() As Boolean
            Get
                Return m_NextButton.FlatStyle = FlatStyle.Flat
            End Get
            Set(ByVal value As Boolean)
                For Each button In {m_PreviousButton, m_NextButton, m_CancelButton}
                    button.FlatStyle = If(value, FlatStyle.Flat, FlatStyle.Standard)
                Next
            End Set
        End Property

    End Class
End Namespace
