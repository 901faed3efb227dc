' Implements the generate command. ParseArguments turns command-line switches into source folders,
' a destination folder, include and exclude filters in a DrfFileFilterManager, and builder flags,
' then supplies default source folders and checks the destination. Execute must run after parsing.
' It loads the source folders into the DrfManager catalog, asks the filter manager for the
' scope/program-id pairs to skip, configures an XmlDrfBuilder with the flags and exclusions, and
' builds each remaining DRF set once. One list of scope/program-id pairs serves both as the
' exclusion set and as the record of sets already handled, and per-file failures are collected and
' rethrown together at the end.
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Drf


Public Class GenerateCommand
    Implements IXmlDrfBuilderCommand

    ''' <summary>
    ''' Kept only so Execute can point the DRF catalog file at the application's working directory.
    ''' </summary>
    Private m_Application As XmlDrfBuilderApplication
    ''' <summary>
    ''' Filled by each -src switch in order; if none is given, ParseArguments replaces it with the
    ''' common DRF folders.
    ''' </summary>
    Private m_SourceFolders As New List(Of String)
    ''' <summary>
    ''' Mandatory: ParseArguments throws unless this is set to an existing folder, except when help
    ''' was requested.
    ''' </summary>
    Private m_DestinationFolder As String
    ''' <summary>
    ''' Collects every include and exclude filter; Execute turns these into the scope/program-id
    ''' pairs to skip.
    ''' </summary>
    Private m_FilterManager As New DrfFileFilterManager
    Private m_ForceRebuild As Boolean
    Private m_GenerateStandardDrf As Boolean = False
    Private m_OptimizeFileSize As Boolean = False
    Private m_GenerateOriginalFileAttribute As Boolean = False
    Private m_GenerateOriginalCrcAttribute As Boolean = False
    ''' <summary>
    ''' Held as Object and cast back to XmlDrfFileNameStyle in Execute; it stays DrfSetName unless
    ''' -FN:SP is given.
    ''' </summary>
    Private m_OutputFileNameStyle As Object = XmlDrfFileNameStyle.DrfSetName
    ''' <summary>
    ''' When set, ParseArguments skips its validation and Execute only prints usage.
    ''' </summary>
    Private m_PrintUsage As Boolean

    Public ReadOnly Property Name As String Implements IXmlDrfBuilderCommand.Name
        Get
            Return "generate"
        End Get
    End Property

    ''' <summary>
    ''' The application is stored for later use in Execute; no other work is done here.
    ''' </summary>
    Public Sub New(application As XmlDrfBuilderApplication)
        m_Application = application
    End Sub

    ''' <summary>
    ''' Every switch listed here matches a Case in ParseArguments, so keep the two in step when
    ''' adding options; help and ? are accepted but not listed.
    ''' </summary>
    Public Sub PrintUsage() Implements IXmlDrfBuilderCommand.PrintUsage
        Console.WriteLine("")
        Console.WriteLine("  -> To generate XmlDrf use the 'generate' command.")
        Console.WriteLine("")
        Console.WriteLine("     usage: generate -dest:<path> [-src:<path>] [filters] [options]")
        Console.WriteLine("     param:")
        Console.WriteLine("       -dest:<path>        // Specifies the destination folder where")
        Console.WriteLine("                              XmlDrf files are to be generated.")
        Console.WriteLine("       -src:<path>         // Specifies a source folder containing the")
        Console.WriteLine("                              original DRF files.  This parameter can be")
        Console.WriteLine("                              specified more than once. When not specified,")
        Console.WriteLine("                              the common LonMarks drf folders are used.")
        Console.WriteLine("     filters:")
        Console.WriteLine("       -name:<val>         // Specifies the set name of specific XmlDrf files")
        Console.WriteLine("                              to be generated. This parameter can be specified")
        Console.WriteLine("                              more than once.")
        Console.WriteLine("       -scope:<val>        // Specifies the scope of specific XmlDrf files to")
        Console.WriteLine("                              be generated. This parameter can be specified")
        Console.WriteLine("                              more than once.")
        Console.WriteLine("       -pid:<val>          // Specifies the program identifier of specific")
        Console.WriteLine("                              XmlDrf files to be generated. This parameter")
        Console.WriteLine("                              can be specified more than once.")
        Console.WriteLine("       -set:<scope>_<pid>  // Specifies the set identifier of a specific")
        Console.WriteLine("                              XmlDrf file to be generated. This parameter can")
        Console.WriteLine("                              be specified more than once.")
        Console.WriteLine("       -xname:<val>        // Specifies the set name of specific XmlDrf files")
        Console.WriteLine("                              to be excluded from generation. This parameter")
        Console.WriteLine("                              can be specified more than once.")
        Console.WriteLine("       -xscope:<val>       // Specifies the scope of specific XmlDrf files to")
        Console.WriteLine("                              be excluded from generation. This parameter can")
        Console.WriteLine("                              be specified more than once.")
        Console.WriteLine("       -xpid:<val>         // Specifies the program identifier of specific")
        Console.WriteLine("                              XmlDrf files to be excluded from generation.")
        Console.WriteLine("                              This parameter can be specified more than once.")
        Console.WriteLine("       -xset:<scope>_<pid> // Specifies the set identifier of a specific")
        Console.WriteLine("                              XmlDrf file to be excluded from generation. This")
        Console.WriteLine("                              parameter can be specified more than once.")
        Console.WriteLine("     options:")
        Console.WriteLine("       -F                  // Forces regeneration of XmlDrf sets.")
        Console.WriteLine("       -CA                 // Generates originalCrc attributes.")
        Console.WriteLine("       -FA                 // Generates originalFile attributes.")
        Console.WriteLine("       -GS                 // Generates STANDARD drf set.")
        Console.WriteLine("       -FS                 // Optimizes the generated file size")
        Console.WriteLine("       -FN:SP              // Generates file names using scope and program")
    End Sub

    Public Sub ParseArguments(args As IEnumerable(Of String)) Implements IXmlDrfBuilderCommand.ParseArguments
        ' All Case tests share this variable, and the branch that matches reads the argument's
        ' value from it.
        Dim value As String = String.Empty
        For Each arg In args
            ' Select Case True evaluates the Case expressions top to bottom and runs only the
            ' first one that is True, so each argument is consumed by exactly one branch.
            Select Case True
                ' 
                ' The following arguments requires a value
                ' 
                Case ArgumentParsingHelper.MatchesdArgumentWithValue(arg, "src", value)
                    If String.IsNullOrEmpty(value) Then
                        Throw New Exception(String.Format("Invalid 'src' parameter value of '{0}'", value))
                    End If
                    ' Repeated -src switches accumulate, whereas a repeated -dest simply
                    ' overwrites the earlier value.
                    m_SourceFolders.Add(value)
                Case ArgumentParsingHelper.MatchesdArgumentWithValue(arg, "dest", value)
                    If String.IsNullOrEmpty(value) Then
                        Throw New Exception(String.Format("Invalid 'dest' parameter value of '{0}'", value))
                    End If
                    m_DestinationFolder = value
                    ' 
                    ' Include filters
                    ' 
                Case ArgumentParsingHelper.MatchesdArgumentWithValue(arg, "name", value) '<name[=value]>
                    ' Any failure while adding is rethrown with the switch name and value, keeping
                    ' the original as the inner exception.
                    Try
                        m_FilterManager.NameInclusions.Add(value)
                    Catch e As Exception
                        Throw New Exception(String.Format("Invalid 'name' parameter value of '{0}' ", value), e)
                    End Try
                Case ArgumentParsingHelper.MatchesdArgumentWithValue(arg, "scope", value) '<scope[=value]>
                    Try
                        ' Enum.Parse accepts either a FileScope member name or a numeric string,
                        ' so -scope:3 works as well as a name; a number outside the defined
                        ' members still parses without error.
                        Dim scopeIntegerValue = CInt([Enum].Parse(GetType(FileScope), value))
                        Dim scopeValue = CType(scopeIntegerValue, FileScope)
                        m_FilterManager.ScopeInclusions.Add(scopeValue)
                    Catch e As Exception
                        Throw New Exception(String.Format("Invalid 'scope' parameter value of '{0}' ", value), e)
                    End Try
                Case ArgumentParsingHelper.MatchesdArgumentWithValue(arg, "pid", value) '<pid[= value]>
                    Try
                        Dim pid As New ProgramIdInfo(value)
                        m_FilterManager.ProgramIdInclusions.Add(pid)
                    Catch e As Exception
                        Throw New Exception(String.Format("Invalid 'pid' parameter value of '{0}' ", value), e)
                    End Try
                Case ArgumentParsingHelper.MatchesdArgumentWithValue(arg, "set", value) '<set[=value]>
                    Try
                        ' The value is split at the first underscore: for 3_xyz the scope part is
                        ' "3" and everything after the underscore, here "xyz", goes to
                        ' ProgramIdInfo. With no underscore, IndexOf returns -1 and Substring(0,
                        ' -1) throws, which the Catch reports as an invalid 'set' value; a leading
                        ' underscore leaves an empty scope string, which Enum.Parse rejects.
                        Dim valueSepIndex = value.IndexOf("_")
                        Dim scopeIntegerValue = CInt([Enum].Parse(GetType(FileScope), value.Substring(0, valueSepIndex)))
                        Dim scopeValue = CType(scopeIntegerValue, FileScope)
                        Dim pid = New ProgramIdInfo(value.Substring(valueSepIndex + 1))
                        m_FilterManager.SetInclusions.Add(New Tuple(Of FileScope, ProgramIdInfo)(scopeValue, pid))
                    Catch e As Exception
                        Throw New Exception(String.Format("Invalid 'set' parameter value of '{0}' ", value), e)
                    End Try
                    ' 
                    ' Exclude filter
                    ' 
                Case ArgumentParsingHelper.MatchesdArgumentWithValue(arg, "xname", value) '<name[=value]>
                    Try
                        m_FilterManager.NameExclusions.Add(value)
                    Catch e As Exception
                        Throw New Exception(String.Format("Invalid 'xname' parameter value of '{0}' ", value), e)
                    End Try
                Case ArgumentParsingHelper.MatchesdArgumentWithValue(arg, "xscope", value) '<scope[=value]>
                    Try
                        Dim scopeIntegerValue = CInt([Enum].Parse(GetType(FileScope), value))
                        Dim scopeValue = CType(scopeIntegerValue, FileScope)
                        m_FilterManager.ScopeExclusions.Add(scopeValue)
                    Catch e As Exception
                        Throw New Exception(String.Format("Invalid 'xscope' parameter value of '{0}' ", value), e)
                    End Try
                Case ArgumentParsingHelper.MatchesdArgumentWithValue(arg, "xpid", value) '<pid[= value]>
                    Try
                        Dim pid As New ProgramIdInfo(value)
                        m_FilterManager.ProgramIdExclusions.Add(pid)
                    Catch e As Exception
                        Throw New Exception(String.Format("Invalid 'xpid' parameter value of '{0}' ", value), e)
                    End Try
                Case ArgumentParsingHelper.MatchesdArgumentWithValue(arg, "xset", value) '<set[=value]>
                    Try
                        ' Parsed exactly as for -set, including the rejection of a value with no
                        ' underscore.
                        Dim valueSepIndex = value.IndexOf("_")
                        Dim scopeIntegerValue = CInt([Enum].Parse(GetType(FileScope), value.Substring(0, valueSepIndex)))
                        Dim scopeValue = CType(scopeIntegerValue, FileScope)
                        Dim pid = New ProgramIdInfo(value.Substring(valueSepIndex + 1))
                        m_FilterManager.SetExclusions.Add(New Tuple(Of FileScope, ProgramIdInfo)(scopeValue, pid))
                    Catch e As Exception
                        Throw New Exception(String.Format("Invalid 'xset' parameter value of '{0}' ", value), e)
                    End Try

                    ' 
                    ' The following arguments are simple flags
                    ' 
                    ' ForceRebuild ' 
                Case ArgumentParsingHelper.MatchesArgument(arg, "F")
                    m_ForceRebuild = True
                    ' 
                    ' GenerateOriginalCrcAttribute '
                Case ArgumentParsingHelper.MatchesArgument(arg, "CA")
                    m_GenerateOriginalCrcAttribute = True
                    ' 
                    ' GenerateOriginalFileAttribute '
                Case ArgumentParsingHelper.MatchesArgument(arg, "FA")
                    m_GenerateOriginalFileAttribute = True
                    ' 
                    ' GenerateStandardDrf '
                Case ArgumentParsingHelper.MatchesArgument(arg, "GS")
                    m_GenerateStandardDrf = True
                    ' 
                    ' OptimizeFileSize '
                Case ArgumentParsingHelper.MatchesArgument(arg, "FS")
                    m_OptimizeFileSize = True
                    ' 
                    ' Output file name style '
                Case ArgumentParsingHelper.MatchesArgument(arg, "FN:SP")
                    ' This is the only alternative to the DrfSetName default set in the field
                    ' initializer.
                    m_OutputFileNameStyle = XmlDrfFileNameStyle.ScopeAndProgram
                    ' 
                    ' Command help. 
                    ' This requirement can be handle prior to the content of the command to be tolerant to invalid parameters 
                    ' 
                Case ArgumentParsingHelper.MatchesArgument(arg, "help") OrElse ArgumentParsingHelper.MatchesArgument(arg, "?")
                    ' Help only sets the flag: parsing continues, so an unknown switch after it
                    ' still throws, but the checks after the loop are skipped.
                    m_PrintUsage = True
                    ' 
                    ' Undefined thus invalid parameter
                    ' 
                Case Else
                    Throw New Exception(String.Format("Invalid '{0}' command parameter", arg))
            End Select
        Next

        If Not m_PrintUsage Then
            ' Make sure we have at least one drf folder
            If m_SourceFolders.Count = 0 Then
                ' The defaults are used only when no -src was given at all; an empty default list
                ' ends parsing with an exception.
                m_SourceFolders = LonWorksUtils.GetCommonDrfFolders()
                If m_SourceFolders.Count = 0 Then
                    Throw New Exception("The common Drf folders can be found. Consider using the 'src' parameter.")
                End If
            End If
            ' Make sure the 'dest' parameter is defined
            If String.IsNullOrEmpty(m_DestinationFolder) Then
                ' Unlike -src, the destination has no default.
                Throw New Exception("The mandatory 'dest' parameter is missing.")
            End If
            ' Make sure the destination folder exists
            If Not IO.Directory.Exists(m_DestinationFolder) Then
                ' The folder must already exist, because nothing here creates it.
                Throw New Exception("The destination folder " & m_DestinationFolder & " does not exists.")
            End If
        End If
    End Sub

    Public Sub Execute() Implements IXmlDrfBuilderCommand.Execute
        ' Returning here keeps a help request from touching the DrfManager catalog or the file
        ' system.
        If m_PrintUsage Then
            PrintUsage()
            Return
        End If
        ' 
        ' First print the applied command line
        ' 
        Console.WriteLine("")
        ' Only the arguments are echoed, without the program name.
        Dim commandArgs As String() = Environment.GetCommandLineArgs()
        ' String.Join starts at index 1 and takes Length - 1 items, so with no arguments it prints
        ' an empty string after "Command:".
        Console.WriteLine("Command:{0}", String.Join(" ", commandArgs, 1, commandArgs.Length - 1))
        Console.WriteLine("")
        Console.WriteLine("Generating Xml Drf sets:")
        ' 
        ' Add all the folders to the internal catalog 
        ' 
        DrfManager.LdrfCatalogFilePath = m_Application.WorkingDirectory
        DrfManager.CatalogSource = DrfCatalogSourceType.Ldrf ' Must be execute first
        ' All source folders, whether given by -src or the defaults, are added in one call.
        DrfManager.AddFoldersToCatalog(DrfCatalogSourceType.Ldrf, m_SourceFolders.ToArray())
        ' This list is read twice: once filtered to DrfFile items for the exclusions, and once in
        ' full by the build loop, so items that are not DrfFile are still built but never feed the
        ' exclusion computation.
        Dim allDrfFiles = DrfManager.GetAllFiles(Of TypeFile)(False)
        ' 
        ' Prepare all exclusion sets
        ' 
        Dim builtSetCache As New List(Of Tuple(Of FileScope, ProgramIdInfo))
        ' The filter manager computes the pairs to skip from the catalogued files. The returned
        ' list is both handed to the builder and extended by the loop below.
        builtSetCache = m_FilterManager.BuildDrfSetExclusions(allDrfFiles.OfType(Of DrfFile)())
        ' 
        ' Prepare all builder parameters
        ' 
        Dim drfBuilder = New Global.Braretix.Network.Data.Lon.Drf.XmlDrfBuilder(m_DestinationFolder)
        drfBuilder.GenerateStandardDrf = m_GenerateStandardDrf
        drfBuilder.OptimizeFileSize = m_OptimizeFileSize
        drfBuilder.GenerateOriginalFileAttribute = m_GenerateOriginalFileAttribute
        drfBuilder.GenerateOriginalCrcAttribute = m_GenerateOriginalCrcAttribute
        ' The cast succeeds because the field only ever holds an XmlDrfFileNameStyle value.
        drfBuilder.OutputFileNameStyle = CType(m_OutputFileNameStyle, XmlDrfFileNameStyle)
        drfBuilder.ForceRebuild = m_ForceRebuild
        ' The builder receives the exclusion pairs as they stand at this point, before the loop
        ' appends built sets.
        drfBuilder.BuildExclusions.AddRange(builtSetCache)
        ' 
        ' Process each Drf file
        ' 
        Dim failureExceptions As New List(Of Exception)
        Console.WriteLine("")
        For Each drfFile In allDrfFiles
            Try
                ' Find returns Nothing when no pair matches; Object.Equals compares scope and
                ' program id through their own Equals. A match means the set is either excluded or
                ' already built for an earlier file of the same set.
                If builtSetCache.Find(Function(ds) Object.Equals(ds.Item1, drfFile.Scope) AndAlso Object.Equals(ds.Item2, drfFile.ProgramId)) IsNot Nothing Then
                    ' 
                    ' This specific DRF file (or DRF set) is to be excluded
                    ' 
                    Continue For
                End If
                Console.Write("Processing {0}... ", drfFile.FilePath)
                ' The whole set is built from its scope and program id, not just this file. For
                ' example, if two of three files share scope 3 and the same program id, the first
                ' builds the set and the second is skipped by the check above.
                drfBuilder.BuildFromDrfSet(drfFile.Scope, drfFile.ProgramId)
                Console.WriteLine("Done!")
            Catch e As Exception
                ' The pair is still recorded after the Try, so a set that failed is not retried
                ' for its other files.
                Console.WriteLine("Failed!")
                ' The file path goes in the outer message and the builder's own exception is kept
                ' as the inner exception.
                failureExceptions.Add(New Exception(String.Format("Failed processing file '{0}'", drfFile.FilePath), e))
            End Try
            ' Add this file to the DrfSet cache
            builtSetCache.Add(New Tuple(Of FileScope, ProgramIdInfo)(drfFile.Scope, drfFile.ProgramId))
        Next
        ' 
        ' Verify for any failing cases
        ' 
        If failureExceptions.Count <> 0 Then
            ' Each wrapped failure becomes an inner exception; with two failures the message reads
            ' "Failed processing 2 file(s)".
            Throw New AggregateException(String.Format("Failed processing {0} file(s)", failureExceptions.Count), failureExceptions)
        End If

    End Sub
End Class
