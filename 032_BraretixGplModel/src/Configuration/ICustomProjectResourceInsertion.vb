' Inserts a resource into a project at a preferred index, optionally overriding the configuration,
' and returns the outcome as a result object.
Imports Braretix.Gpl.Model.CodeLibrary
Imports Braretix.Gpl.Model.Configuration

Namespace Configuration
Public Interface ICustomProjectResourceInsertion
    Function InsertIntoProject(placeHolderInsertHelper As CodeSnippetPlaceHolderInsertHelper, prj As Project, preferredIndex As Integer, overrideConfiguration As Boolean) As CustomProjectResourceInsertionResult
End Interface
End Namespace
