' Hands the old and new project managers to handlers resolving a conflict between them, and those
' handlers may cancel through the inherited Cancel flag.
Imports System.ComponentModel

Namespace Documents
Public Class ProjectConflictResolvingEventArgs
    Inherits CancelEventArgs

    Private m_OldProject As ProjectManager
    Private m_NewProject As ProjectManager

    Public ReadOnly Property OldProject As ProjectManager
        Get
            Return m_OldProject
        End Get
    End Property

    Public ReadOnly Property NewProject As ProjectManager
        Get
            Return m_NewProject
        End Get
    End Property

    Public Sub New(oldProject As ProjectManager, newProject As ProjectManager)
        m_OldProject = oldProject
        m_NewProject = newProject
    End Sub
End Class
End Namespace
