' Specializes the shared generic worker for ImportWorkItem values without adding behavior of its
' own.
Namespace Configuration.Import
Public Class ImportWorker
  Inherits Braretix.Shared.Workers.GenericWorker(Of ImportWorkItem)

  ''' <summary>
  ''' Adds no setup; VB implicitly calls the base class's parameterless constructor.
  ''' </summary>
  Sub New()
  End Sub
End Class
End Namespace
