' Runs the configured rules in two passes, ordered by the PriorityInfo attribute on each rule's
' class. It also maps the "conversionboolean" option names to ConversionBooleanOption and leaves
' every other name to the base manager.
Imports Braretix.Gpl.Conversion.Options

Namespace Rules
''' <summary>
''' Represents a conversion-based <see cref="Braretix.Shared.Rules.RuleManager">rule manager context</see>.
''' </summary>
Public Class ConversionManager
    Inherits Braretix.Shared.Rules.RuleManager

    ''' <summary>
    ''' Overloads the <see cref="Braretix.Shared.Rules.RuleManager.Run">Run</see>
    ''' method of <see cref="Braretix.Shared.Rules.RuleManager">base class</see>
    ''' to add specific conversion treatments.
    ''' </summary>
    Public Overrides Sub Run(context As Braretix.Shared.Rules.RuleContext)
        ' Perform pre- & post- task to conversion context.
        Dim preRules As New List(Of Braretix.Shared.Rules.Rule)
        Dim postRules As New List(Of Braretix.Shared.Rules.Rule)

        ' Classes marked Priority.None run in the first pass. Every other priority, including the
        ' NormalClass default that unmarked classes get, runs in the second pass, and order within
        ' each pass follows Me.Rules.
        Dim priority As Attributes.Priority
        For Each rule As Braretix.Shared.Rules.Rule In Me.Rules
            priority = Attributes.PriorityInfoAttribute.GetAttribute(rule.GetType()).Value
            Select Case priority
                Case Attributes.Priority.None
                    preRules.Add(rule)
                Case Else
                    postRules.Add(rule)
            End Select

        Next

        ' Each rule runs inside its own Try, so an exception is logged under the rule's name and
        ' the remaining rules still run. Every rule receives Nothing as its second argument.
        For Each rule As Braretix.Shared.Rules.Rule In preRules
            Try
                rule.Run(context, Nothing)

            Catch ex As Exception
                Tools.Loggers.Logger.Error(String.Format("An error occured while runing the rule {0}.", rule.Name), ex)
            End Try

        Next

        For Each rule As Braretix.Shared.Rules.Rule In postRules
            Try
                rule.Run(context, Nothing)

            Catch ex As Exception
                Tools.Loggers.Logger.Error(String.Format("An error occured while runing the rule {0}.", rule.Name), ex)

            End Try

        Next

    End Sub

    Public Overrides Function GetOptionTypeFromName(typeName As String) As Type
        ' Matching ignores case, so "ConversionBooleanOption" also maps here. A typeName of
        ' Nothing would throw at ToLower.
        Select Case typeName.ToLower()
            Case "conversionboolean", "conversionbooleanoption"
                Return GetType(ConversionBooleanOption)

            Case Else
                Return MyBase.GetOptionTypeFromName(typeName)

        End Select

    End Function

End Class
End Namespace
