' Marks a class with the name of a static method that decides whether a JSON object can be read as
' that class. CanRead looks that method up by reflection on the type it is given and calls it with
' the JObject.
Imports System.Reflection
Imports Newtonsoft.Json.Linq

Namespace Serialization.Json

  <AttributeUsage(AttributeTargets.[Class], AllowMultiple:=False, Inherited:=True)> _
  Public Class JsonCanReadAttribute
    Inherits Attribute

    Private m_MethodName As String


    Public ReadOnly Property MethodName As String
      Get
        Return Me.m_MethodName
      End Get
    End Property

    Public Sub New(methodName As String)
      m_MethodName = methodName
    End Sub

    Public Function CanRead(objectType As Type, jObject As JObject) As Boolean
      Dim method = objectType.GetMethod(MethodName, BindingFlags.[Static] Or BindingFlags.[Public] Or BindingFlags.NonPublic)
      ' The method may be public or non-public but must be static, take exactly one parameter that
      ' accepts a JObject, and return Boolean. Any other shape throws instead of returning False.
      Dim validMethod = method IsNot Nothing AndAlso method.GetParameters().Length = 1 AndAlso GetType(JObject).IsAssignableFrom(method.GetParameters()(0).ParameterType) AndAlso GetType(Boolean).IsAssignableFrom(method.ReturnType)

      If Not validMethod Then
        Throw New InvalidOperationException(String.Format("The method {0} does not exist on type {1} or does not have the right signature of MethodName(JObject) As Boolean", MethodName, objectType.Name))
      End If

      Return CBool(method.Invoke(Nothing, New Object() {jObject}))
    End Function
  End Class

End Namespace
