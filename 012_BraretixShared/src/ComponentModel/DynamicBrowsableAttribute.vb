' Attribute that names a Boolean callback on the described object; the callback decides at run
' time whether a member may be shown, and ObjectTypeDescriptorHelper evaluates it through
' CanBrowse.
Imports System.Reflection

Namespace ComponentModel
    <AttributeUsage(AttributeTargets.All)>
    Public Class DynamicBrowsableAttribute
        Inherits Attribute

        Private m_CallBackMethodName As String
        Public ReadOnly Property CallBackMethodName As String
            Get
                Return m_CallBackMethodName
            End Get
        End Property

        Public Sub New(callBackMethodName As String)
            m_CallBackMethodName = callBackMethodName
        End Sub

        ''' <summary>
        ''' The callback must take no parameters, since Invoke is given an empty array. A missing
        ''' method, or one that does not return Boolean, gives False, which hides the member.
        ''' </summary>
        Public Function CanBrowse(onObject As Object) As Boolean
            Dim mi = onObject.GetType.GetMethod(m_CallBackMethodName, BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.NonPublic Or BindingFlags.Public)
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
