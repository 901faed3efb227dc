''' <summary>
''' Contract shared by the tool's commands: name, argument parsing, usage, execution.
''' </summary>
Public Interface IXmlDrfBuilderCommand
    ReadOnly Property Name As String
    Sub ParseArguments(args As IEnumerable(Of String))
    Sub PrintUsage()
    Sub Execute()
End Interface
