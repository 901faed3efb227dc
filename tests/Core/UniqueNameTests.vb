Imports Braretix.Shared.Properties

''' <summary>
''' A collection that keeps names unique renames a newcomer with the collection's separator and a
''' number (012), as the variable tree does with an empty separator.
''' </summary>
Public Class UniqueNameTests

    <Fact>
    Public Sub DuplicateNameTakesSeparatorAndNumber()
        Dim items As New ObjectPropertyContainerCollection(Of Component)() With {.EnsureNamesUnique = True, .UniqueNameNumberSeparator = ""}

        items.Add(New Component("Var"))
        items.Add(New Component("Var"))
        items.Add(New Component("Var"))

        Assert.Equal({"Var", "Var1", "Var2"}, items.Select(Function(c) c.Name.Value).ToArray())
    End Sub

End Class
