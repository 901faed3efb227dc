Namespace Configuration.ShortStack.Variables
    ''' <summary>
    ''' Groups the changes made inside a Using block: the project hears of them once, when the
    ''' block ends. A variable that is not in a project yet (project Nothing) notifies nobody.
    ''' </summary>
    Public Class UndoRedoBatch
        Implements IDisposable

        Private m_Project As Project

        Public Sub New(project As Project)
            Me.m_Project = project
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If Me.m_Project IsNot Nothing Then
                Me.m_Project.NotifyProjectChanged()
                Me.m_Project = Nothing
            End If
        End Sub
    End Class
End Namespace
