' Rule output that carries a list of objects for child rules to work on. The producing rule fills
' ObjectList directly, and consumers read the objects through IObjectListProvider.
Imports System
Imports System.Collections.Generic

Namespace Rules

Public Class ObjectListRuleOutput
    Inherits RuleOutput
    Implements IObjectListProvider

    Private m_Objects As List(Of Object)

    Public ReadOnly Property ObjectList As List(Of Object)
        Get
            Return m_Objects
        End Get
    End Property

    Public Sub New(rule As Rule)
        MyBase.new(rule, Nothing)
        m_Objects = New List(Of Object)
    End Sub

    Public Sub New(rule As Rule, parentRuleOutput As RuleOutput)
        MyBase.new(rule, parentRuleOutput)
        m_Objects = New List(Of Object)
    End Sub

    Public Function GetObjectList() As System.Collections.Generic.List(Of Object) Implements IObjectListProvider.GetObjectList
        ' Consumers get a copy, so changing it cannot alter the list this output holds.
        Return New List(Of Object)(ObjectList)
    End Function

End Class

End Namespace
