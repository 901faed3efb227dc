' Contract to check a help namespace and start help at a numeric keyword.
Namespace Forms
Public Interface IHelpStarter
    Function CanStart(helpNamespace As String) As Boolean
    Function StartHelp(ByVal helpNamespace As String, helpKeyword As Integer) As Integer
End Interface
End Namespace
