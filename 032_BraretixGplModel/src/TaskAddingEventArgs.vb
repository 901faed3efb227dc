Imports System.ComponentModel

''' <summary>
''' Carries a task about to be added; Task is fixed at construction, and handlers may change
''' only Canceled.
''' </summary>
Public Class TaskAddingEventArgs
    Inherits EventArgs


    ''' <summary>
    ''' Gets the Task being added to the project.
    ''' </summary>
    Public ReadOnly Property Task As Task

    ''' <summary>
    ''' Gets or sets whether the adding process has been canceled.
    ''' </summary>
    ''' <remarks>Setting this property to true allow to prevent the task to be added to the project.</remarks>
    Public Property Canceled As Boolean


    Public Sub New(ByVal task As Task)

        Me.Task = task

    End Sub

End Class
