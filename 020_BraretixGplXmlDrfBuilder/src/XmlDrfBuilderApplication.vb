''' <summary>
''' The XmlDrf builder console program: the first argument names the command ("list" or
''' "generate"), the others go to that command. ReturnCode is 0 on success, 1 when the arguments
''' are wrong and 2 when the command failed. Errors are written to the standard output, which the
''' programs running the builder keep.
''' </summary>
Public Class XmlDrfBuilderApplication

    Public Const ReturnCodeSuccess As Integer = 0
    Public Const ReturnCodeInvalidArguments As Integer = 1
    Public Const ReturnCodeFailure As Integer = 2

    Private ReadOnly m_Commands As List(Of IXmlDrfBuilderCommand)
    Private m_ReturnCode As Integer

    Public Sub New()
        m_Commands = New List(Of IXmlDrfBuilderCommand) From {New ListCommand(Me), New GenerateCommand(Me)}
    End Sub

    Public ReadOnly Property ReturnCode As Integer
        Get
            Return m_ReturnCode
        End Get
    End Property

    ''' <summary>
    ''' The folder where the builder keeps its own DRF catalog, apart from the installed one.
    ''' </summary>
    Public ReadOnly Property WorkingDirectory As String
        Get
            Dim folder = IO.Path.Combine(IO.Path.GetTempPath(), "Braretix.Gpl.XmlDrfBuilder")
            IO.Directory.CreateDirectory(folder)
            Return folder
        End Get
    End Property

    Public Sub Run()
        Run(Environment.GetCommandLineArgs().Skip(1).ToArray())
    End Sub

    Private Sub Run(args As String())
        m_ReturnCode = ReturnCodeSuccess
        If args.Length = 0 Then
            PrintUsage()
            m_ReturnCode = ReturnCodeInvalidArguments
            Return
        End If
        If ArgumentParsingHelper.MatchesArgument(args(0), "help") OrElse ArgumentParsingHelper.MatchesArgument(args(0), "?") Then
            PrintUsage()
            Return
        End If

        Dim command = m_Commands.FirstOrDefault(Function(c) String.Equals(c.Name, args(0), StringComparison.OrdinalIgnoreCase))
        If command Is Nothing Then
            Console.WriteLine("Error: unknown command '{0}'.", args(0))
            PrintUsage()
            m_ReturnCode = ReturnCodeInvalidArguments
            Return
        End If

        Try
            command.ParseArguments(args.Skip(1))
        Catch ex As Exception
            PrintError(ex)
            command.PrintUsage()
            m_ReturnCode = ReturnCodeInvalidArguments
            Return
        End Try

        Try
            command.Execute()
        Catch ex As Exception
            PrintError(ex)
            m_ReturnCode = ReturnCodeFailure
        End Try
    End Sub

    Private Sub PrintUsage()
        Console.WriteLine("")
        Console.WriteLine("Braretix.Gpl.XmlDrfBuilder <command> [parameters]")
        Console.WriteLine("  Use '<command> -help' for the parameters of one command.")
        For Each command As IXmlDrfBuilderCommand In m_Commands
            command.PrintUsage()
        Next
    End Sub

    Private Shared Sub PrintError(ex As Exception)
        Console.WriteLine("")
        Console.WriteLine("Error: {0}", ex.Message)
        Dim aggregate = TryCast(ex, AggregateException)
        Dim causes As IEnumerable(Of Exception) = If(aggregate IsNot Nothing, aggregate.InnerExceptions, If(ex.InnerException IsNot Nothing, {ex.InnerException}, {}))
        For Each cause In causes
            Console.WriteLine("  {0}", cause.Message)
            If cause.InnerException IsNot Nothing Then Console.WriteLine("    {0}", cause.InnerException.Message)
        Next
    End Sub

End Class
