Imports Braretix.Gpl.Model.Commands

Namespace Shapes

  ''' <summary>
  ''' A shape that removes itself from its document, recording the commands that undo the removal
  ''' in the given composite command.
  ''' </summary>
  Public Interface IRemovable

    Sub Remove(ByVal command As CompositeCommand)

  End Interface

End Namespace
