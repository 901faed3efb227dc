Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties

Namespace Configuration.Variables
  ''' <summary>
  ''' An object whose subscribers are kept in a list the subscribers add themselves to and remove themselves from.
  ''' </summary>
  Public Interface ISubscribable

    ReadOnly Property Subscribers As PowerList(Of ISubscriber)

  End Interface
End Namespace
