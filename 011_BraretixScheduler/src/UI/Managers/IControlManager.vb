' Contract for a control manager: focus, control ownership, selection count, item status and page
' data.
Imports Braretix.Scheduler.Model.Enums
Imports Braretix.Scheduler.UI.Enums

Namespace UI.Managers
  Public Interface IControlManager
    Property Focused As Boolean

    Function IsControlOwner(ctrl As Control) As Boolean

    Function SelectedItemsCount() As Integer
    Function GetItemsStatus() As ItemStats

    Property DataInPage As DataInPage

  End Interface
End Namespace
