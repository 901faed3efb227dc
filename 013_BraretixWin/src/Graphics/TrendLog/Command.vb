Namespace Graphics.TrendLog

    ''' <summary>
    ''' Defines a method (command) that can be inserted into a lsit of command 
    ''' (from outside) that can then be redone, undone or converted.  Code
    ''' is stored into sub class that inherit from this class.  Using this system 
    ''' allows easy complete access to the income of each operation and performs operation description
    ''' based on a unique command.
    ''' </summary>
    ''' <remarks></remarks>
    Public MustInherit Class [Command]

        ''' <summary>
        ''' In sub classes, represents the code used
        ''' to undo the operation stored in the current
        ''' instance. 
        ''' </summary>
        ''' <remarks></remarks>
        Public MustOverride Sub Undo()

        ''' <summary>
        ''' In sub classes, represents the code used
        ''' to redo the operation stored in the current
        ''' instance.
        ''' </summary>
        ''' <remarks></remarks>
        Public MustOverride Sub [Do]()

        ''' <summary>
        ''' Converts the stored value -if any- from the source coordinate
        ''' to the target coordinate.
        ''' </summary>
        ''' <remarks></remarks>
        Public MustOverride Sub Convert(ByVal value As PlanMapInfo)

        ''' <summary>
        ''' Get the owner who call the command
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Owner() As TrendLogManager

        ''' <summary>
        ''' Creates a new command
        ''' </summary>
        ''' <param name="owner">The owner that notified the command</param>
        ''' <remarks></remarks>
        Protected Sub New(ByVal owner As TrendLogManager)
            ' Derived commands reach the chart state they change through this owner, as
            ' RectangleCommand does with ZoomRectangle. Each command must be able to run Do and
            ' Undo repeatedly.
            Me.Owner = owner
        End Sub
    End Class
End Namespace
