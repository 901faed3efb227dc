' Carries both ends of a project change as ProjectManager references, OldProject for before and
' NewProject for after. The constructor stores both without checks, so either one is Nothing if
' the caller passes Nothing.
Namespace Documents
  ''' <summary>
  ''' Class containing event arguments for the 'ProjectChangedEventHandler' event delegate (See ProjectManager class).
  ''' </summary>
  Public Class ProjectChangedEventArgs
    Inherits EventArgs

#Region "Fields"

    Private m_OldProject As ProjectManager
    Private m_NewProject As ProjectManager

#End Region

#Region "Class constructors"

    Public Sub New(oldProject As ProjectManager, newProject As ProjectManager)
      m_OldProject = oldProject
      m_NewProject = newProject
    End Sub

#End Region

#Region "Properties"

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

#End Region

  End Class
End Namespace
