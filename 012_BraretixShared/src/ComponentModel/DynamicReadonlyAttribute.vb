' Attribute that names a Boolean callback deciding at run time whether a field or property is
' read-only; ObjectPropertyDescriptor.IsReadOnly evaluates it.
Imports System.Reflection

Namespace ComponentModel
    <AttributeUsage(AttributeTargets.Field Or AttributeTargets.Property, AllowMultiple:=False)>
    Public Class DynamicReadOnlyAttribute
        Inherits Attribute

        Private m_IsReadOnlyMethodName As String
        Public ReadOnly Property CallBackMethodName As String
            Get
                Return m_IsReadOnlyMethodName
            End Get
        End Property

        Public Sub New(callBackMethodName As String)
            m_IsReadOnlyMethodName = callBackMethodName
        End Sub

        ''' <summary>
        ''' Looks up the named method on the object's runtime type, public or not and static or
        ''' instance, and calls it with no arguments. A missing method, or one that does not return
        ''' Boolean, leaves the member editable (False).
        ''' </summary>
        Public Function IsReadOnly(onObject As Object) As Boolean
            Dim mi = onObject.GetType.GetMethod(m_IsReadOnlyMethodName, BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.NonPublic Or BindingFlags.Public)
            If mi Is Nothing Then Return False
            If Not mi.ReturnType Is GetType(Boolean) Then Return False
            Dim res As Boolean
            If mi.IsStatic Then
                res = CBool(mi.Invoke(Nothing, New Object() {}))
            Else
                res = CBool(mi.Invoke(onObject, New Object() {}))
            End If

            Return res
        End Function
    End Class
End Namespace
