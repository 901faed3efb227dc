Imports System.Reflection

Namespace Tools
    ''' <summary>
    ''' The attribute may appear once per class. A marked class means that rule may be used at most
    ''' once within a rule set.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Class, AllowMultiple:=False)> _
    Public Class SingleUsageRuleAttribute
        Inherits Attribute

        ''' <summary>
        ''' Determines if a given rule Type is declared as a <see cref="SingleUsageRuleAttribute"/>.
        ''' </summary>
        ''' <param name="ruleType">The rule Type to be introspected.</param>
        ''' <returns>
        ''' True if <paramref name="ruleType"/> represents a rule that can be used at most one time within a rule set; False otherwise.
        ''' </returns>
        Public Shared Function IsSingleUsage(ByVal ruleType As Type) As Boolean
            ' The search uses inherit True, so a subclass of a marked rule also counts as single
            ' usage.
            Return Not ruleType.GetCustomAttributes(GetType(SingleUsageRuleAttribute), True).FirstOrDefault Is Nothing
        End Function

        ''' <summary>
        ''' Determines if a given rule Type is declared as a <see cref="SingleUsageRuleAttribute"/>.
        ''' </summary>
        ''' <param name="ruleType">The rule Type to be introspected.</param>
        ''' <param name="baseType">A <see cref="Type"/> to be filled with the defining base type of the rule represented by <paramref name="ruleType"/>.</param>
        ''' <returns>
        ''' True if <paramref name="ruleType"/> represents a rule that can be used at most one time within a rule set; False otherwise.
        ''' </returns>
        Public Shared Function IsSingleUsage(ByVal ruleType As Type, ByRef baseType As Type) As Boolean
            ' The walk goes up the base chain, checking each level with inherit False. Each hit
            ' overwrites the previous one, so baseType ends as the topmost marked type. For C : B
            ' : A with A and C marked, the result is A.
            baseType = Nothing

            Dim currentType As Type = ruleType

            Do Until currentType Is Nothing
                If Not currentType.GetCustomAttributes(GetType(SingleUsageRuleAttribute), False).FirstOrDefault Is Nothing Then
                    baseType = currentType
                End If

                currentType = currentType.BaseType
            Loop

            Return Not baseType Is Nothing
        End Function
    End Class
End Namespace
