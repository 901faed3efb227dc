' Implements the list command, which prints the name, scope, program id, set identifier and
' location of each DRF file found either in source folders or in a folder of already generated
' XmlDrf files. ParseArguments chooses between the two, falling back to the common DRF folders
' when neither is given and refusing both together. Execute then points DrfManager's catalog at
' the chosen source and prints one block per file.
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Drf

Public Class ListCommand
    Implements IXmlDrfBuilderCommand

    Private m_Application As XmlDrfBuilderApplication
    Private m_SourceFolders As New List(Of String)
    Private m_DestinationFolder As String
    Private m_PrintUsage As Boolean

    Public ReadOnly Property Name As String Implements IXmlDrfBuilderCommand.Name
        Get
            Return "list"
        End Get
    End Property

    ''' <summary>
    ''' The application is stored only for its working directory, used when cataloguing source
    ''' folders.
    ''' </summary>
    Public Sub New(application As XmlDrfBuilderApplication)
        m_Application = application
    End Sub

    Public Sub PrintUsage() Implements IXmlDrfBuilderCommand.PrintUsage
        Console.WriteLine("")
        Console.WriteLine("  -> To list all the Drf sets available from either a specified source or ")
        Console.WriteLine("     destination folder use the 'list' command.")
        Console.WriteLine("")
        Console.WriteLine("     usage: list [-src:<path> or -dest:<path>]")
        Console.WriteLine("     param:")
        Console.WriteLine("       -src:<path>  // Specifies a source folder containing the")
        Console.WriteLine("                       original Drf files.  This parameter can be")
        Console.WriteLine("                       specified more than once. When not specified,")
        Console.WriteLine("                       the common LonMarks drf folders are used.")
        Console.WriteLine("       -dest:<path> // Specifies the destination folder containing")
        Console.WriteLine("                       already generated XmlDrf files.")
        Console.WriteLine("     Note:")
        Console.WriteLine("        The -src and -dest parameters are mutually exclusive for this")
        Console.WriteLine("        command. Meaning only one of them can be specified at a time.")
    End Sub

    Public Sub ParseArguments(args As IEnumerable(Of String)) Implements IXmlDrfBuilderCommand.ParseArguments
        Dim value As String = String.Empty
        For Each arg In args
            Select Case True
                ' 
                ' The following arguments requires a value
                ' 
                Case ArgumentParsingHelper.MatchesdArgumentWithValue(arg, "src", value)
                    If String.IsNullOrEmpty(value) Then
                        Throw New Exception(String.Format("Invalid 'src' parameter value of '{0}'", value))
                    End If
                    ' Several -src switches accumulate, while -dest keeps only the last value
                    ' given.
                    m_SourceFolders.Add(value)
                Case ArgumentParsingHelper.MatchesdArgumentWithValue(arg, "dest", value)
                    If String.IsNullOrEmpty(value) Then
                        Throw New Exception(String.Format("Invalid 'dest' parameter value of '{0}'", value))
                    End If
                    m_DestinationFolder = value
                    ' 
                    ' Command help. 
                    ' This requirement can be handle prior to the content of the command to be tolerant to invalid parameters
                    ' 
                Case ArgumentParsingHelper.MatchesArgument(arg, "help") OrElse ArgumentParsingHelper.MatchesArgument(arg, "?")
                    ' Only the flag is set: later unknown switches still throw, but the checks
                    ' below are skipped.
                    m_PrintUsage = True
                    ' 
                    ' Undefined thus invalid parameter
                    ' 
                Case Else
                    Throw New Exception(String.Format("Invalid '{0}' command parameter", arg))
            End Select
        Next
        If Not m_PrintUsage Then
            ' Make sure we have at least one output folder defined
            If m_SourceFolders.Count = 0 AndAlso String.IsNullOrEmpty(m_DestinationFolder) Then
                m_SourceFolders = LonWorksUtils.GetCommonDrfFolders()
                If m_SourceFolders.Count = 0 Then
                    Throw New Exception("Either the 'src' or the 'dest' parameter must be specified.")
                End If
            End If
            ' After the defaulting above, both can be present only if the user supplied both.
            If Not m_SourceFolders.Count = 0 AndAlso Not String.IsNullOrEmpty(m_DestinationFolder) Then
                Throw New Exception("The 'src' and 'dest' parameters can't be specified at the same time.")
            End If
        End If
    End Sub

    Public Sub Execute() Implements IXmlDrfBuilderCommand.Execute
        If m_PrintUsage Then
            PrintUsage()
            Return
        End If
        ' 
        ' First print the applied command line
        ' 
        Console.WriteLine("")
        Dim commandArgs As String() = Environment.GetCommandLineArgs()
        Console.WriteLine("Command:{0}", String.Join(" ", commandArgs, 1, commandArgs.Length - 1))
        ' A non-empty source list means source mode; otherwise the destination folder was given
        ' and its XmlDrf files are listed.
        If Not m_SourceFolders.Count = 0 Then
            Console.WriteLine("")
            Console.WriteLine("Listing of drf sets:")
        Else
            Console.WriteLine("")
            Console.WriteLine("Listing of already genrated Xml Drf sets:")
        End If
        ' 
        ' Add all the folders to the internal catalog 
        ' 
        If Not m_SourceFolders.Count = 0 Then
            DrfManager.LdrfCatalogFilePath = m_Application.WorkingDirectory
            DrfManager.CatalogSource = DrfCatalogSourceType.Ldrf ' Must be execute first
            DrfManager.AddFoldersToCatalog(DrfCatalogSourceType.Ldrf, m_SourceFolders.ToArray())
        Else
            ' In destination mode the catalog is read from the generated XmlDrf files, with the
            ' sanity check turned off.
            DrfManager.XmlDrfDirectory = m_DestinationFolder
            DrfManager.CatalogSanityCheckEnabled = False
            DrfManager.CatalogSource = DrfCatalogSourceType.Xml
        End If
        Dim allDrfFiles = DrfManager.GetAllFiles(Of TypeFile)(True)
        For Each drfFile As TypeFile In allDrfFiles
            Console.WriteLine("")
            Console.WriteLine("Name={0}", IO.Path.GetFileNameWithoutExtension(drfFile.Name))
            ' The scope is printed both as its number and as its name.
            Console.WriteLine("Scope={0} ({1})", CInt(drfFile.Scope).ToString("D"), drfFile.Scope.ToString())
            Console.WriteLine("ProgramId={0}", drfFile.ProgramId.ToString())
            ' This number_programId form matches what the generate command's -set and -xset
            ' switches parse, because Enum.Parse accepts the numeric scope.
            Console.WriteLine("Set={0}_{1}", CInt(drfFile.Scope).ToString("D"), drfFile.ProgramId.ToString())
            Console.WriteLine("Path={0}", IO.Path.GetDirectoryName(drfFile.FilePath))
            Console.WriteLine("File={0}", IO.Path.GetFileName(drfFile.FilePath))
        Next
    End Sub
End Class
