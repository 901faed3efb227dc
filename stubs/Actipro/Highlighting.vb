' Stand-in for Actipro SyntaxEditor's highlighting (ActiproSoftware.Windows.Controls.SyntaxEditor
' .Highlighting and .Highlighting.Implementation): the registry that maps classification types to
' the styles the editor paints tokens with.
Imports ActiproSoftware.Text

Namespace ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting

    Public Enum HighlightingStyleLineStyle
        None
        Solid
        Dot
        Dash
        Wave
    End Enum

    Public Interface IHighlightingStyle
        ReadOnly Property Foreground As System.Windows.Media.Brush
        ReadOnly Property Background As System.Windows.Media.Brush
        ReadOnly Property Bold As Boolean?
        ReadOnly Property Italic As Boolean?
    End Interface

    Public Interface IHighlightingStyleRegistry
        Function GetClassificationType(key As String) As IClassificationType
        Sub Register(classificationType As IClassificationType, style As IHighlightingStyle)
        Function GetStyle(classificationType As IClassificationType) As IHighlightingStyle
    End Interface

    Public Class HighlightingStyleRegistry
        Implements IHighlightingStyleRegistry

        Private ReadOnly m_Types As New Dictionary(Of String, IClassificationType)
        Private ReadOnly m_Styles As New Dictionary(Of String, IHighlightingStyle)

        Public Function GetClassificationType(key As String) As IClassificationType Implements IHighlightingStyleRegistry.GetClassificationType
            Dim result As IClassificationType = Nothing
            m_Types.TryGetValue(key, result)
            Return result
        End Function

        Public Sub Register(classificationType As IClassificationType, style As IHighlightingStyle) Implements IHighlightingStyleRegistry.Register
            m_Types(classificationType.Key) = classificationType
            m_Styles(classificationType.Key) = style
        End Sub

        Public Function GetStyle(classificationType As IClassificationType) As IHighlightingStyle Implements IHighlightingStyleRegistry.GetStyle
            Dim result As IHighlightingStyle = Nothing
            If classificationType IsNot Nothing Then m_Styles.TryGetValue(classificationType.Key, result)
            Return result
        End Function
    End Class

    Public NotInheritable Class AmbientHighlightingStyleRegistry
        Public Shared ReadOnly Property Instance As IHighlightingStyleRegistry = New HighlightingStyleRegistry
    End Class

End Namespace

Namespace ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting.Implementation

    Public Class HighlightingStyle
        Implements IHighlightingStyle

        Public Sub New()
        End Sub

        ''' <summary>
        ''' The underlineStyle and underlineBrush arguments are taken but dropped, and the style has
        ''' no underline members, so no underline ever reaches the editor in this stub;
        ''' SyntaxEditor's highlighting styles do keep an underline style and draw it.
        ''' </summary>
        Public Sub New(foreground As System.Windows.Media.Brush, background As System.Windows.Media.Brush, bold As Boolean?, italic As Boolean?, underlineStyle As HighlightingStyleLineStyle, underlineBrush As System.Windows.Media.Brush)
            Me.Foreground = foreground
            Me.Background = background
            Me.Bold = bold
            Me.Italic = italic
        End Sub

        Public ReadOnly Property Foreground As System.Windows.Media.Brush Implements IHighlightingStyle.Foreground
        Public ReadOnly Property Background As System.Windows.Media.Brush Implements IHighlightingStyle.Background
        Public ReadOnly Property Bold As Boolean? Implements IHighlightingStyle.Bold
        Public ReadOnly Property Italic As Boolean? Implements IHighlightingStyle.Italic
    End Class

End Namespace
