Namespace Graphics.TrendLog

    ''' <summary>
    ''' Represensts a private <see cref="Command">Command</see> class that ensure 
    ''' the history of the group is well preserved.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class GroupsCommand
        Inherits [Command]

        Public Sub New(ByVal owner As TrendLogManager, ByVal group As List(Of [Command]))
            MyBase.New(owner)
            ' The caller's list itself is stored, so adding to it later changes what this command
            ' does.
            Items = group
        End Sub

        Public Property Items() As List(Of [Command])

        ''' <summary>
        ''' In sub classes, represents the code used
        ''' to undo the operation stored in the current
        ''' instance. 
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides Sub Undo()
            ' Undo runs the items in the reverse order of Do.
            For i As Integer = Items.Count - 1 To 0 Step -1
                Items(i).Undo()
            Next
        End Sub

        ''' <summary>
        ''' In sub classes, represents the code used
        ''' to redo the operation stored in the current
        ''' instance.
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides Sub [Do]()
            For Each item In Items
                item.Do()
            Next
        End Sub

        ''' <summary>
        ''' Contained commands are not converted when the plan mapping changes.
        ''' </summary>
        Public Overrides Sub Convert(ByVal value As PlanMapInfo)
            'Not Used        
        End Sub
    End Class
End Namespace
