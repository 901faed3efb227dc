Imports System.ComponentModel

Namespace Utils
''' <summary>
''' Enumerates where can be made a Find and Replace
''' </summary>
Public Enum SearchLocation
    ''' <summary>
    ''' Scopes run from narrowest to widest. The descriptions supply the display text.
    ''' </summary>
    <Description("Selection")> Selection = 0
    <Description("Current Document")> CurrentDocument = 1
    <Description("All Opened Documents")> AllOpenedDocuments = 2
    <Description("Entire Project")> EntireProject = 3
End Enum
End Namespace
