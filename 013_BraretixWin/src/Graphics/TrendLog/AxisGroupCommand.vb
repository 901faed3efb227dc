Namespace Graphics.TrendLog

    ''' <summary>
    ''' Stores the mapping start value and the scroll bar value of an axis
    ''' so they can be applied back to it.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class AxisCommandConfig
        ''' <summary>
        ''' Creates a new command
        ''' </summary>
        ''' <param name="owner">The owner that notified the command</param>
        ''' <param name="mapStartValue">The map start value</param>
        ''' <param name="scrollbarValue">The scroll bar value</param>
        ''' <remarks></remarks> 
        Public Sub New(ByVal owner As AxisInfo, ByVal mapStartValue As Single, ByVal scrollbarValue As Single)
            Me.MapStartValue = mapStartValue
            Me.Owner = owner
            Me.ScrollBarValue = scrollbarValue
        End Sub

        Public Sub New(ByVal owner As AxisInfo)
            Me.Owner = owner
            ' Snapshots the axis's current map start and scroll position, so the axis needs
            ' MappingInfo and ScrollBar set.
            Me.MapStartValue = owner.MappingInfo.SourceLocation
            Me.ScrollBarValue = owner.ScrollBar.Value
        End Sub

        Public Sub [Do]()
            ' The map start and the scroll bar are written separately, in this order.
            Owner.MappingInfo.SourceLocation = Me.MapStartValue
            Owner.ScrollBar.Value = Me.ScrollBarValue
        End Sub

        Public Property MapStartValue As Single
        Public Property ScrollBarValue As Single
        Public Property Minimum As Single
        Public Property MaxImum As Single
        Public Property Owner As AxisInfo
    End Class


    ''' <summary>
    ''' Represents a specialized <see cref="Command">Command</see> that 
    ''' is associated with the scroll modification of a group of axes.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class AxisGroupCommand
        Inherits [Command]

        ''' <summary>
        ''' Creates a new command
        ''' </summary>
        ''' <param name="owner">The owner that notified the command</param>
        ''' <param name="group">The group</param>
        ''' <param name="startValue">The map start value</param>
        ''' <param name="scrollbarValue">The scroll bar value</param>
        ''' <remarks></remarks> 
        Public Sub New(ByVal owner As TrendLogManager, ByVal group As List(Of AxisInfo), ByVal startValue As Single, ByVal scrollbarValue As Single)
            ' Every axis in the group receives the same start and scroll values. The undo snapshot
            ' is taken here, so the command must be created before the change is applied.
            MyBase.New(owner)
            For Each item In group
                DoList.Add(New AxisCommandConfig(item, startValue, scrollbarValue))
                UndoList.Add(New AxisCommandConfig(item))
            Next
        End Sub

        Public Property UndoList As List(Of AxisCommandConfig) = New List(Of AxisCommandConfig)
        Public Property DoList As List(Of AxisCommandConfig) = New List(Of AxisCommandConfig)

        ''' <summary>
        ''' In sub classes, represents the code used
        ''' to undo the operation stored in the current
        ''' instance. 
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides Sub Undo()
            ' Restores each axis to the state captured at construction.
            For Each command In UndoList
                command.Do()
            Next
        End Sub

        ''' <summary>
        ''' In sub classes, represents the code used
        ''' to redo the operation stored in the current
        ''' instance.
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides Sub [Do]()
            For Each command In DoList
                command.Do()
            Next
        End Sub

        ''' <summary>
        ''' The stored values are left unchanged when the plan mapping changes.
        ''' </summary>
        Public Overrides Sub Convert(value As PlanMapInfo)
        End Sub
    End Class
End Namespace
