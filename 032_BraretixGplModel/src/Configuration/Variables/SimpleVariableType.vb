' Simple variable types mapped by TypeMap to .NET type names; None, Numeric and Enum all map to
' System.Single.
Imports Braretix.Shared.Tools

Namespace Configuration.Variables
  Public Enum SimpleVariableType
    <TypeMap("System.Single")> [None] = -1
    <TypeMap("System.String")> [String] = 1
    <TypeMap("System.Boolean")> [Boolean] = 2
    <TypeMap("System.Single")> [Numeric] = 3
    <TypeMap("System.Single")> [Enum] = 4
  End Enum
End Namespace
