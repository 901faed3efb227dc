' Creates an object within a given list and removes a view model element from a list.
Imports Braretix.Gpl.Model.Configuration.Common.ViewModel

Namespace Configuration.Bacnet.ViewModel
Public Interface IBacnetUINodeSubObjectManager
    Sub CreateObject(collection As IList)
    Sub RemoveObject(element As ComponentViewModel, collection As IList)
End Interface
End Namespace
