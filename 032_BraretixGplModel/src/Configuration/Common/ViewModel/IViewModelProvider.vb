' Returns the ComponentViewModel for a model object; the flag says whether to create one when none
' exists.
Imports Braretix.Shared.Properties

Namespace Configuration.Common.ViewModel
    Public Interface IViewModelProvider
        Function GetViewModel(modelObject As Object, createIfNotExists As Boolean) As ComponentViewModel
    End Interface
End Namespace
