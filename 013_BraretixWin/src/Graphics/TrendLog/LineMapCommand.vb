Namespace Graphics.TrendLog
    ''' <summary>
    ''' Replays operations by method name. Each name must be a public, parameterless instance method
    ''' on every item's runtime type, such as ZoomIn or ZoomOut. A wrong name fails only at run
    ''' time, when InvokeMember finds no method.
    ''' </summary>
    Public Class LineMapCommand
        Inherits [Command]

        ''' <summary>
        ''' Indicates the items target
        ''' </summary>
        ''' <remarks></remarks>
        Public Property Items() As List(Of LineMapInfo)

        ''' <summary>
        ''' The undo method name
        ''' </summary>
        ''' <remarks></remarks>
        Public Property UndoName() As String

        ''' <summary>
        ''' The do method name
        ''' </summary>
        ''' <remarks></remarks>
        Public Property DoName() As String

        ''' <summary>
        ''' Creates a new instance
        ''' </summary>
        ''' <param name="owner"></param>
        ''' <param name="list"></param>
        ''' <param name="undoName"></param>
        ''' <param name="doName"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal owner As TrendLogManager, ByVal list As List(Of LineMapInfo), ByVal undoName As String, ByVal doName As String)
            MyBase.New(owner)

            Me.Items = list
            Me.UndoName = undoName
            Me.DoName = doName
        End Sub

        Public Overrides Sub Undo()
            For Each item In Items
                item.GetType.InvokeMember(UndoName, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.InvokeMethod, Nothing, item, Nothing)
            Next
        End Sub

        Public Overrides Sub [Do]()
            For Each item In Items
                item.GetType.InvokeMember(DoName, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.InvokeMethod, Nothing, item, Nothing)
            Next
        End Sub

        Public Overrides Sub Convert(value As PlanMapInfo)
        End Sub
    End Class
End Namespace
