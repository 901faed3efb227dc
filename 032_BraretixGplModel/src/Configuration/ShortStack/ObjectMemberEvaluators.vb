Imports Braretix.Shared.Runtime

Namespace Configuration.ShortStack
    ''' <summary>
    ''' Matches an item whose member (a property or field, found by name) equals a value. The
    ''' changeable type resources list these to include or exclude types by their node info.
    ''' </summary>
    Public Class GenericObjectMemberEvaluator(Of T)
        Implements IObjectMemberEvaluator

        Private m_Value As T
        Private m_MemberName As String

        Public Sub New(value As T, memberName As String)
            Me.m_Value = value
            Me.m_MemberName = memberName
        End Sub

        Public Function IsObjectMemberValueEqualTo(item As Object) As Boolean Implements IObjectMemberEvaluator.IsObjectMemberValueEqualTo
            If item Is Nothing Then Return False

            Dim itemType As Type = item.GetType()
            Dim memberValue As Object
            Dim prop = itemType.GetProperty(Me.m_MemberName)
            If prop IsNot Nothing Then
                memberValue = prop.GetValue(item, Nothing)
            Else
                Dim field = itemType.GetField(Me.m_MemberName)
                If field Is Nothing Then Return False
                memberValue = field.GetValue(item)
            End If

            Return Object.Equals(memberValue, Me.m_Value)
        End Function
    End Class

    ''' <summary>
    ''' Gives the same answer for every item: True matches all of them.
    ''' </summary>
    Public Class StaticObjectMemberEvaluator
        Implements IObjectMemberEvaluator

        Private m_Result As Boolean

        Public Sub New(result As Boolean)
            Me.m_Result = result
        End Sub

        Public Function IsObjectMemberValueEqualTo(item As Object) As Boolean Implements IObjectMemberEvaluator.IsObjectMemberValueEqualTo
            Return Me.m_Result
        End Function
    End Class
End Namespace
