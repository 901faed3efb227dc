' Stand-in for NLog.Windows.Forms' RichTextBoxRowColoringRule and RichTextBoxWordColoringRule
' (namespace NLog.Targets): the row and word colouring rules of a rich-text-box log target.
' Colours are colour names; "Empty" keeps the text box's own colour.
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports NLog.Conditions
Imports NLog.Config

Namespace NLog.Targets

    ''' <summary>
    ''' Colours a whole log line when its condition holds for the log event.
    ''' </summary>
    <NLogConfigurationItem>
    Public Class RichTextBoxRowColoringRule

        ''' <summary>
        ''' The rule used when no other rule matches: keeps the text box's colours and font.
        ''' </summary>
        Public Shared ReadOnly [Default] As New RichTextBoxRowColoringRule()

        Public Sub New()
            Me.New(Nothing, "Empty", "Empty", FontStyle.Regular)
        End Sub

        Public Sub New(condition As String, fontColor As String, backColor As String)
            Me.New(condition, fontColor, backColor, FontStyle.Regular)
        End Sub

        Public Sub New(condition As String, fontColor As String, backColor As String, fontStyle As FontStyle)
            If condition IsNot Nothing Then
                Me.Condition = ConditionParser.ParseExpression(condition)
            End If
            Me.FontColor = fontColor
            Me.BackgroundColor = backColor
            Me.Style = fontStyle
        End Sub

        <RequiredParameter>
        Public Property Condition As ConditionExpression

        <DefaultValue("Empty")>
        Public Property FontColor As String

        <DefaultValue("Empty")>
        Public Property BackgroundColor As String

        Public Property Style As FontStyle

        Public Function CheckCondition(logEvent As LogEventInfo) As Boolean
            Return True.Equals(Me.Condition.Evaluate(logEvent))
        End Function
    End Class

    ''' <summary>
    ''' Colours every match of a regular expression (or of a plain text) in a new log line.
    ''' </summary>
    <NLogConfigurationItem>
    Public Class RichTextBoxWordColoringRule

        Private m_CompiledRegex As Regex

        Public Sub New()
            Me.FontColor = "Empty"
            Me.BackgroundColor = "Empty"
        End Sub

        Public Property Regex As String

        Public Property Text As String

        Public Property IgnoreCase As Boolean

        <DefaultValue("Empty")>
        Public Property FontColor As String

        <DefaultValue("Empty")>
        Public Property BackgroundColor As String

        Public Property Style As FontStyle

        ''' <summary>
        ''' The expression built from Regex, or from the escaped Text when no Regex is set.
        ''' </summary>
        Public ReadOnly Property CompiledRegex As Regex
            Get
                If m_CompiledRegex Is Nothing Then
                    Dim pattern As String = Me.Regex
                    If pattern Is Nothing AndAlso Me.Text IsNot Nothing Then
                        pattern = System.Text.RegularExpressions.Regex.Escape(Me.Text)
                    End If
                    Dim options As RegexOptions = RegexOptions.Compiled
                    If Me.IgnoreCase Then
                        options = options Or RegexOptions.IgnoreCase
                    End If
                    m_CompiledRegex = New Regex(pattern, options)
                End If
                Return m_CompiledRegex
            End Get
        End Property
    End Class
End Namespace
