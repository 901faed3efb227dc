' Rule that narrows its parent's object list by ObjectCondition. When there is no condition, or no
' object list to filter, it passes the parent's output through unchanged.
Imports System
Imports System.Xml
Imports Braretix.Shared.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools
Imports Braretix.Shared.Rules

Namespace Rules

<RuleName("Group")>
Public Class GroupRule
    Inherits Rule

    Public Sub New(manager As RuleManager)
        MyBase.New(manager)
    End Sub

    Public Sub New(manager As RuleManager, xmlNode As XmlNode)
        MyBase.New(manager, xmlNode)
    End Sub

    Protected Overrides Function InternalRun(context As RuleContext, parentOutput As RuleOutput) As RuleOutput
        ' Without a condition, or when the parent output has no object list, the group is
        ' transparent: its children receive exactly the parent's output.
        If Not String.IsNullOrEmpty(ObjectCondition) AndAlso TypeOf parentOutput Is IObjectListProvider Then
            ' A new list is built, so the parent's list is left untouched; objects keep their
            ' original order.
            Dim output As New ObjectListRuleOutput(Me, parentOutput)
            For Each obj As Object In CType(parentOutput, IObjectListProvider).GetObjectList
                If EvaluateConditionOnObject(obj, ObjectCondition) Then
                    output.ObjectList.Add(obj)
                End If
            Next
            Return output
        Else
            Return parentOutput
        End If
    End Function

End Class

End Namespace
