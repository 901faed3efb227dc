' Rule that calls a named parameterless method on each object from its parent rule's output. The
' call is made either on the object itself or on an object reached from it by the "on" query path.
' Objects that fail the rule's ObjectCondition, or whose path gives Nothing, are skipped. A
' missing method stops the run with an exception.
Imports System
Imports System.Xml
Imports Braretix.Shared.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools
Imports Braretix.Shared.Rules

Namespace Rules

Public Class CallMethodRule
    Inherits Rule

    Private m_MethodName As String
    Private m_ObjectPath As String

    Public Property MethodName As String
        Get
            Return m_MethodName
        End Get
        Set(value As String)
            m_MethodName = value
        End Set
    End Property

    Public Property ObjectPath As String
        Get
            Return m_ObjectPath
        End Get
        Set(value As String)
            m_ObjectPath = value
        End Set
    End Property

    Public Sub New(manager As RuleManager)
        MyBase.New(manager)
    End Sub

    Public Sub New(manager As RuleManager, xmlNode As XmlNode)
        MyBase.New(manager, xmlNode)
        ' Both come from the rule's XML: "methodName" names the method and "on" is an optional
        ' query path from each listed object.
        m_MethodName = XmlTools.GetAttributeValue("methodName", xmlNode)
        m_ObjectPath = XmlTools.GetAttributeValue("on", xmlNode)
    End Sub

    Protected Overrides Function InternalRun(context As RuleContext, parentOutput As RuleOutput) As RuleOutput
        ' The parent output must expose an object list, because the rule acts only on the objects
        ' its parent produced.
        If Not TypeOf parentOutput Is IObjectListProvider Then
            Throw New InvalidOperationException("The CallMethod rule can only be used under parent rule providing an output that implements IObjectListProvider.")
        End If
        For Each obj As Object In CType(parentOutput, IObjectListProvider).GetObjectList
            If Not EvaluateConditionOnObject(obj, ObjectCondition) Then
                Continue For
            End If
            Dim target As Object = obj
            If Not String.IsNullOrEmpty(ObjectPath) Then
                ' An empty path means the method is called on the listed object itself.
                target = ObjectTools.GetObjectFromQuery(obj, ObjectPath)
            End If
            If target Is Nothing Then
                Continue For
            End If
            ' The lookup is by name among public members. The call below passes no arguments, so
            ' the method must take none, and an overloaded name makes GetMethod throw
            ' AmbiguousMatchException.
            Dim mi As Reflection.MethodInfo = target.GetType.GetMethod(MethodName)
            If mi Is Nothing Then
                Throw New Exception(String.Format("Unable to find method '{0}' on object '{1}'.", MethodName, target.GetType))
            End If
            mi.Invoke(target, Nothing)
        Next
        ' The result is a new output chained to the parent, holding no objects of its own.
        Return New RuleOutput(Me, parentOutput)
    End Function
    
End Class

End Namespace
