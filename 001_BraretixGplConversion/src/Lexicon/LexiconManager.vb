Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Gpl.UI
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Collections.Trees.Extensions
Imports System.IO
Imports System.Reflection
Imports System.Text
Imports System.Text.RegularExpressions

Namespace Lexicon
    ''' <summary>
    ''' Meant to be constructed once per run: the constructor loads extensions and plans the task
    ''' groups, then Run executes them. Once ProcessingCanceled is true, nothing in this class sets
    ''' it back.
    ''' </summary>
    Public Class LexiconManager
#Region "Constants"
        ''' <summary>
        ''' Key of a resource's name: {0} is the resource type's display name with spaces removed,
        ''' and {1} is the resource's own name, for example Resource.AnalogValue["Fan1"].Name.
        ''' Friend scope lets other code in the assembly build the same key.
        ''' </summary>
        Friend Const ResourceNameKeyFormat = "Resource.{0}[""{1}""].Name"
        ''' <summary>
        ''' Description counterpart of the resource name key. Its ".Description" suffix is what
        ''' IsDescriptionKey tests, so empty lexicon values under such keys are not reported as
        ''' warnings.
        ''' </summary>
        Private Const ResourceDescriptionKeyFormat = "Resource.{0}[""{1}""].Description"
        ''' <summary>
        ''' Boolean formats are keyed by both texts together, so On/Off yields
        ''' Boolean.Format["On/Off"].TrueText mapped to "On", plus the FalseText key mapped to
        ''' "Off". On/Off and On/Closed therefore get separate entries even though they share a true
        ''' text.
        ''' </summary>
        Private Const BooleanFormatKeyPartTrue = "Boolean.Format[""{0}/{1}""].TrueText"
        Private Const BooleanFormatKeyPartFalse = "Boolean.Format[""{0}/{1}""].FalseText"
        ''' <summary>
        ''' Custom enumerations are keyed by their untranslated name. Their members are keyed by
        ''' 1-based position, not by member value, so reordering members in a project changes which
        ''' translation each member receives.
        ''' </summary>
        Private Const EnumerationKeyNameFormat = "Enumeration.Custom[""{0}""].Name"
        Private Const EnumerationKeyMemberFormat = "Enumeration.Custom[""{0}""].Member[{1}].Name"
        ''' <summary>
        ''' A data tree folder is keyed by its name alone, without its parent path, so folders with
        ''' the same name anywhere in the tree share one translation. Both the gfx logical tree and
        ''' DG5 binding paths use this key.
        ''' </summary>
        Private Const EnvysionTreeFolderKeyFormat = "EnvysionDataTree.AnyFolder[""{0}""].Name"
        Private Const FavoriteGroupKeyFormat = "Favorite.AnyGroup[""{0}""].Name"
        ''' <summary>
        ''' Variable keys use the variable's full name, so two variables with the same short name in
        ''' different places stay distinct.
        ''' </summary>
        Private Const VariableKeyDisplayFormat = "Variable.FullName[""{0}""].DisplayName"
        Private Const VariableKeyDescriptionFormat = "Variable.FullName[""{0}""].Description"
        Private Const VariableKeyStringValueFormat = "Variable.FullName[""{0}""].StringValue"
        ''' <summary>
        ''' Variable enumeration members use the same 1-based positional index as custom enumeration
        ''' members.
        ''' </summary>
        Private Const VariableKeyEnumMemberFormat = "Variable.FullName[""{0}""].Enumeration.Member[{1}].Name"

        ''' <summary>
        ''' The assistant key formats take the document name first, then each ancestor's name, then
        ''' the node's own name. This is the argument order that LexiconizeAssistantSheetNode and
        ''' TranslateAssistantSheetNode accumulate as they recurse.
        ''' </summary>
        Public Const AssistantSheetMenuNameKeyFormat = "Assistant.Sheet[""{0}""].Menu[""{1}""].Name"
        Public Const AssistantSheetTableNameKeyFormat = "Assistant.Sheet[""{0}""].Menu[""{1}""].Tab[""{2}""].Name"
        Public Const AssistantSheetGroupNameKeyFormat = "Assistant.Sheet[""{0}""].Menu[""{1}""].Tab[""{2}""].Group[""{3}""].Name"

        ''' <summary>
        ''' A custom text's key is simply the text produced by Encoding.Gfx.GetLexiconKey. The same
        ''' constant is also passed as a filler entry in many UpdateInfo argument arrays.
        ''' </summary>
        Public Const CustomLexiconFormat = "{0}"
        ''' <summary>
        ''' Incoming and outgoing tags share this format, so a tag name used in both directions maps
        ''' to a single lexicon entry.
        ''' </summary>
        Public Const BlockTagFormat = "Block.Tag[""{0}""].Name"

        ''' <summary>
        ''' Marked as flags, so values combine bitwise: Lexiconized Or Included is 3.
        ''' </summary>
        <Flags>
        Private Enum LexionStatus
            None = 0
            Lexiconized = 1
            Included = 2
        End Enum

#End Region

#Region "Declarations"

        ''' <summary>
        ''' The bit flags that choose which groups InitializeTasks builds; IsCreateExcelFile and the
        ''' other Is* functions test them.
        ''' </summary>
        Private m_ConversionTasks As LexiconConversionTasks
        Private m_Loaded As Boolean
        ''' <summary>
        ''' Holds the file lists, the lexicon dictionary and the excluded resource types that every
        ''' task reads through its project argument.
        ''' </summary>
        Private m_ProjectInfo As ProjectInfo
        ''' <summary>
        ''' Collects only the progress events with a non-empty message, as filtered in
        ''' OnProgressing. Messages sent through OnSendMessage are raised but never stored here.
        ''' </summary>
        Private m_Logs As New List(Of EventArgs)
        ''' <summary>
        ''' Ordered execution plan filled once by InitializeTasks. Run walks it front to back, so
        ''' the order of the groups is part of the behaviour.
        ''' </summary>
        Private m_TaskGroups As New List(Of TaskGroup)


#End Region

#Region "Events"

        ''' <summary>
        ''' For events raised by OnProgressing the sender is this manager. For events raised by
        ''' OnSendMessage it is the FileInfo that the message concerns.
        ''' </summary>
        Public Event LexiconConversionStatusUpdate(sender As Object, e As LexiconConversionInfoArgs)

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Order matters here: extensions are registered first, then ProjectInfo is built, then
        ''' InitializeTasks reads both ConversionTasks and m_ProjectInfo. Moving InitializeTasks
        ''' earlier would plan groups from empty state.
        ''' </summary>
        Public Sub New(conversionTasks As LexiconConversionTasks, projectInfos As Dictionary(Of String, FileInfo), lexiconfile As LexiconExcelFileInfo)
            Dim manager As New Braretix.Gpl.UI.GplApplicationExtensionManager(Nothing)
            ' Extension DLLs come from an Extensions folder under the application base directory.
            ' AssemblyResolve below probes that same folder for dependencies it cannot find among
            ' loaded assemblies.
            manager.RegisterExtensionsFromFolder(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Extensions"), "*.dll")
            Me.m_ConversionTasks = conversionTasks
            ' The excluded resource types list is read from Config\ExcludedResourceTypes.xml next
            ' to the application. TranslateResources later checks resource type full names against
            ' it.
            Me.m_ProjectInfo = New ProjectInfo(Me, projectInfos, lexiconfile, conversionTasks, System.IO.Path.Combine(System.IO.Path.Combine(My.Application.Info.DirectoryPath, "Config"), "ExcludedResourceTypes.xml"))

            InitializeTasks()
        End Sub


#End Region

#Region "Properties"
        ''' <summary>
        ''' Declaring the current AppDomain WithEvents is what wires AssemblyResolve as a handler.
        ''' The hook lasts as long as this instance, and every instance adds its own handler.
        ''' </summary>
        Private WithEvents m_Assembly As AppDomain = AppDomain.CurrentDomain

        ''' <summary>
        ''' Returns the live list, not a copy, so callers that add or remove groups change what Run
        ''' executes.
        ''' </summary>
        Public ReadOnly Property TaskGroups As List(Of TaskGroup)
            Get
                Return Me.m_TaskGroups
            End Get
        End Property

        Public ReadOnly Property Loaded As Boolean
            Get
                Return Me.m_Loaded
            End Get
        End Property

        Public ReadOnly Property ConversionTasks As LexiconConversionTasks
            Get
                Return Me.m_ConversionTasks
            End Get
        End Property

        Public ReadOnly Property ProjectInfo As ProjectInfo
            Get
                Return Me.m_ProjectInfo
            End Get
        End Property

        ''' <summary>
        ''' Set by LoadFile when a file flagged DisableGlobalProcessingInCaseError fails to load.
        ''' Run then skips every remaining task on every file.
        ''' </summary>
        Public Property ProcessingCanceled As Boolean

#End Region

#Region "Methods"

        ''' <summary>
        ''' Resolves assembly load failures in two steps. It first returns an already loaded
        ''' assembly whose simple name matches, and only then tries Extensions\&lt;name&gt;.dll.
        ''' </summary>
        Private Function AssemblyResolve(sender As Object, args As System.ResolveEventArgs) As Reflection.Assembly Handles m_Assembly.AssemblyResolve
            Dim name As String = New AssemblyName(args.Name).Name
            Dim asse = AppDomain.CurrentDomain.GetAssemblies()
            ' Only the simple name is compared, so a request for another version or public key
            ' token is satisfied by whichever copy is already loaded.
            For Each assemb In asse
                If assemb.GetName().Name = name Then
                    Return assemb
                End If
            Next
            Dim extDir = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Extensions")
            Dim assemblyPath As String
            assemblyPath = Path.Combine(extDir, name & ".dll")
            ' Returning Nothing when the DLL is absent lets the runtime report its usual load
            ' failure.
            If File.Exists(assemblyPath) Then
                Return Assembly.LoadFrom(assemblyPath)
            Else
                Return Nothing
            End If

        End Function

        ''' <summary>
        ''' Shared loader used as the first task of every group that reads files. Besides loading,
        ''' it sets file.Description, which later tasks reuse as the title of their summaries and
        ''' error messages.
        ''' </summary>
        Private Function LoadFile(file As FileInfo, project As ProjectInfo) As List(Of LexiconConversionTaskInfo)
            Dim Result As New List(Of LexiconConversionTaskInfo)
            Dim taskdesc As String
            ' The description wording depends only on the create flag. For example, a gfx file
            ' named Plant with extension gfx reads "Lexicon creation of gfx file Plant.gfx" in
            ' create mode.
            If (ConversionTasks And LexiconConversionTasks.CreateExcelFile) > 0 Then
                taskdesc = "Lexicon creation of {2} file {0}.{1}"
            Else
                taskdesc = "Lexicon Translation of {2} file {0}.{1}"
            End If
            Dim taskname As String = String.Format("Loading {2} file {0}.{1}", file.DisplayName, file.Extension, file.FileType)
            file.Description = String.Format(taskdesc, file.DisplayName, file.Extension, file.FileType)

            Try
                file.Load()
                Result.Add(
                    OnSendMessage(file, taskname, String.Format(String.Format("Loaded {0} file successfully.", file.FileType)), LexiconConversionStatus.Success))
            Catch ex As Exception
                ' A failure on a file that disables global processing, such as the lexicon Excel
                ' file every translation depends on, stops the whole run instead of just this
                ' file.
                If file.DisableGlobalProcessingInCaseError Then
                    Me.ProcessingCanceled = True
                End If
                ' CannotProcessing makes Run skip this file's remaining tasks, including SaveFile,
                ' so a file that failed to load is never written back.
                file.CannotProcessing = True
                Result.Add(OnSendMessage(file, taskname, String.Format(String.Format("Loading {0} file error: {1}", file.FileType, ex.Message)), LexiconConversionStatus.Error))
            End Try
            Return Result
        End Function

        ''' <summary>
        ''' Groups are appended in a fixed order. Loading the lexicon Excel file comes first because
        ''' every translate task reads the dictionary. Saving it comes last because every lexiconize
        ''' task fills it. Within a group, LoadFile runs first and SaveFile runs last.
        ''' </summary>
        Private Sub InitializeTasks()

            Dim group As TaskGroup
            ' In translate mode the lexicon is loaded before any project file is touched. In
            ' create mode it is never loaded, and the dictionary starts from whatever ProjectInfo
            ' provides.
            If (Me.ConversionTasks And LexiconConversionTasks.CreateExcelFile) = 0 Then
                group = New TaskGroup("Loading lexicon Excel file", {Me.m_ProjectInfo.LexiconFileInfo})
                group.Tasks.Add(New Task(Me.m_ProjectInfo, "Loading lexicon Excel file", "Loading lexicon excel file", New Func(Of FileInfo, ProjectInfo, List(Of LexiconConversionTaskInfo))(AddressOf LoadFile)))
                Me.m_TaskGroups.Add(group)
            End If


            ' The gfx and snippet translation groups are added even when their file list is empty;
            ' Run then iterates no files for them. The DG5 and creation groups below are only
            ' added when their list has files.
            If Me.IsTranslateGFXProject Then
                group = New TaskGroup("Translating gfx project files", Me.m_ProjectInfo.GfxFiles.ToArray)
                group.Tasks.Add(New Task(Me.m_ProjectInfo, "Loading gfx project files", "Loading gfx project files", New Func(Of FileInfo, ProjectInfo, List(Of LexiconConversionTaskInfo))(AddressOf LoadFile)))
                ' The gfx tasks run in this order: tags, boolean formats, enumerations, assistant,
                ' variables, favorites, resources, data tree, and finally the custom text pass.
                ' The custom text pass reopens the file in text mode.
                group.Tasks.Add(New Task(Me.m_ProjectInfo, "Translating block tag", "Lexicon translation of the incomming/outgoing tag name", New Func(Of FileInfo, ProjectInfo, List(Of LexiconConversionTaskInfo))(AddressOf TranslateGfxTags)))
                group.Tasks.Add(New Task(Me.m_ProjectInfo, "Translating boolean texts", "Lexicon translation of the boolean formats", New Func(Of FileInfo, ProjectInfo, List(Of LexiconConversionTaskInfo))(AddressOf TranslateGfxFormats)))
                group.Tasks.Add(New Task(Me.m_ProjectInfo, "Translating enumerations", "Lexicon translation of the custom enumerations", New Func(Of FileInfo, ProjectInfo, List(Of LexiconConversionTaskInfo))(AddressOf TranslateGfxEnumerations)))
                group.Tasks.Add(New Task(Me.m_ProjectInfo, "Translating configuration assistant", "Lexicon translation of the configuration assistant folders", New Func(Of FileInfo, ProjectInfo, List(Of LexiconConversionTaskInfo))(AddressOf TranslateGfxAssitantSheets)))
                group.Tasks.Add(New Task(Me.m_ProjectInfo, "Translating variables", "Lexicon translation of the variable folders", New Func(Of FileInfo, ProjectInfo, List(Of LexiconConversionTaskInfo))(AddressOf TranslateVariables)))
                group.Tasks.Add(New Task(Me.m_ProjectInfo, "Translating favorite groups", "Lexicon translation of the favorite groups", New Func(Of FileInfo, ProjectInfo, List(Of LexiconConversionTaskInfo))(AddressOf TranslateFavoriteGroupNames)))
                group.Tasks.Add(New Task(Me.m_ProjectInfo, "Translating resources", "Lexicon translation of the resource name and descriptions", New Func(Of FileInfo, ProjectInfo, List(Of LexiconConversionTaskInfo))(AddressOf TranslateGfxResources)))
                group.Tasks.Add(New Task(Me.m_ProjectInfo, "Translating data tree", "Lexicon translation of the ECLYPSE Designer data tree", New Func(Of FileInfo, ProjectInfo, List(Of LexiconConversionTaskInfo))(AddressOf TranslateGfxDataTree)))
                group.Tasks.Add(New Task(Me.m_ProjectInfo, "Translating custom lexicons", "Lexicon translation of the custom manual lexicons", New Func(Of FileInfo, ProjectInfo, List(Of LexiconConversionTaskInfo))(AddressOf TranslateManualCustomText)))
                ' Saving last means every earlier translation is written out together. SaveFile
                ' still declines when the file's status already carries an error.
                group.Tasks.Add(New Task(Me.m_ProjectInfo, "Saving gfx project files", "Saving gfx project file", New Func(Of FileInfo, ProjectInfo, List(Of LexiconConversionTaskInfo))(AddressOf SaveFile)))
                Me.m_TaskGroups.Add(group)
            End If


            ' Snippets go through a smaller set of tasks than gfx projects: tags, formats,
            ' enumerations and resources only.
            If Me.IsTranslateSnippetFile Then
                group = New TaskGroup("Translating snippet files", Me.m_ProjectInfo.SnippetFiles.ToArray)
                group.Tasks.Add(New Task(Me.m_ProjectInfo, "Loading snippet files", "Loading snippet files", New Func(Of FileInfo, ProjectInfo, List(Of LexiconConversionTaskInfo))(AddressOf LoadFile)))
                group.Tasks.Add(New Task(Me.m_ProjectInfo, "Translating block tag", "Lexicon translation of the incomming/outgoing tag name", New Func(Of FileInfo, ProjectInfo, List(Of LexiconConversionTaskInfo))(AddressOf TranslateSnippetTags)))
                group.Tasks.Add(New Task(Me.m_ProjectInfo, "Translating boolean texts", "Lexicon translation of the boolean formats", New Func(Of FileInfo, ProjectInfo, List(Of LexiconConversionTaskInfo))(AddressOf TranslateSnippetFormats)))
                group.Tasks.Add(New Task(Me.m_ProjectInfo, "Translating enumerations", "Lexicon translation of the custom enumerations", New Func(Of FileInfo, ProjectInfo, List(Of LexiconConversionTaskInfo))(AddressOf TranslateSnippetEnumerations)))
                group.Tasks.Add(New Task(Me.m_ProjectInfo, "Translating resources", "Lexicon translation of the resource name and descriptions", New Func(Of FileInfo, ProjectInfo, List(Of LexiconConversionTaskInfo))(AddressOf TranslateSnippetResources)))
                group.Tasks.Add(New Task(Me.m_ProjectInfo, "Saving snippet files", "Saving snippet file", New Func(Of FileInfo, ProjectInfo, List(Of LexiconConversionTaskInfo))(AddressOf SaveFile)))
                Me.m_TaskGroups.Add(group)
            End If

            ' DG5 input is split into three groups: zipped projects, plain DG5 files and JSON
            ' files. The last two share TranslateDG5Text because both are handled as raw text.
            If Me.IsTranslateDG5Project Then
                If Me.m_ProjectInfo.ZipDg5Files.Count > 0 Then
                    ' Zipped projects go through TranslateDG5Files, which translates each inner
                    ' DG5 and JSON file and rebuilds the archive entries.
                    group = New TaskGroup("Translating DG5 project file", Me.m_ProjectInfo.ZipDg5Files.ToArray)
                    group.Tasks.Add(New Task(Me.m_ProjectInfo, "Loading DG5 project files", "Loading DG5 project files", New Func(Of FileInfo, ProjectInfo, List(Of LexiconConversionTaskInfo))(AddressOf LoadFile)))
                    group.Tasks.Add(New Task(Me.m_ProjectInfo, "Translating DG5 files", "Lexicon translation of the ECLYPSE Designer data tree in DG5 files ", New Func(Of FileInfo, ProjectInfo, List(Of LexiconConversionTaskInfo))(AddressOf TranslateDG5Files)))
                    group.Tasks.Add(New Task(Me.m_ProjectInfo, "Saving DG5 project files", "Saving DG5 project file", New Func(Of FileInfo, ProjectInfo, List(Of LexiconConversionTaskInfo))(AddressOf SaveFile)))
                    Me.m_TaskGroups.Add(group)
                End If
                If Me.m_ProjectInfo.Dg5Files.Count > 0 Then
                    group = New TaskGroup("Translating DG5 file", Me.m_ProjectInfo.Dg5Files.ToArray)
                    group.Tasks.Add(New Task(Me.m_ProjectInfo, "Loading DG5 file", "Loading DG5 project file", New Func(Of FileInfo, ProjectInfo, List(Of LexiconConversionTaskInfo))(AddressOf LoadFile)))
                    group.Tasks.Add(New Task(Me.m_ProjectInfo, "Translating DG5 files", "Lexicon translation of the ECLYPSE Designer data tree in DG5 file", New Func(Of FileInfo, ProjectInfo, List(Of LexiconConversionTaskInfo))(AddressOf TranslateDG5Text)))
                    group.Tasks.Add(New Task(Me.m_ProjectInfo, "Saving DG5 files", "Saving DG5 file", New Func(Of FileInfo, ProjectInfo, List(Of LexiconConversionTaskInfo))(AddressOf SaveFile)))
                    Me.m_TaskGroups.Add(group)
                End If
                If Me.m_ProjectInfo.JSonFiles.Count > 0 Then
                    group = New TaskGroup("Translating JSon file", Me.m_ProjectInfo.JSonFiles.ToArray)
                    group.Tasks.Add(New Task(Me.m_ProjectInfo, "Loading JSon file", "Loading DG5 project file", New Func(Of FileInfo, ProjectInfo, List(Of LexiconConversionTaskInfo))(AddressOf LoadFile)))
                    group.Tasks.Add(New Task(Me.m_ProjectInfo, "Translating JSon files", "Lexicon translation of the ECLYPSE Designer data tree in JSon file", New Func(Of FileInfo, ProjectInfo, List(Of LexiconConversionTaskInfo))(AddressOf TranslateDG5Text)))
                    group.Tasks.Add(New Task(Me.m_ProjectInfo, "Saving JSon files", "Saving JSon file", New Func(Of FileInfo, ProjectInfo, List(Of LexiconConversionTaskInfo))(AddressOf SaveFile)))
                    Me.m_TaskGroups.Add(group)
                End If
            End If

            ' Creation groups have no SaveFile task of their own. Their only output is the shared
            ' dictionary, which is persisted by the Excel group added at the end.
            If Me.IsCreateExcelFile Then
                If Me.m_ProjectInfo.GfxFiles.Count > 0 Then
                    group = New TaskGroup("Creating lexicons from gfx project file", Me.m_ProjectInfo.GfxFiles.ToArray)
                    group.Tasks.Add(New Task(Me.m_ProjectInfo, "Loading gfx project files", "Loading gfx project files", New Func(Of FileInfo, ProjectInfo, List(Of LexiconConversionTaskInfo))(AddressOf LoadFile)))
                    group.Tasks.Add(New Task(Me.m_ProjectInfo, "Creating lexicons on block tag", "Lexicon creation of the incomming/outgoing tag name", New Func(Of FileInfo, ProjectInfo, List(Of LexiconConversionTaskInfo))(AddressOf LexiconizeGfxTags)))
                    group.Tasks.Add(New Task(Me.m_ProjectInfo, "Creating lexicons on boolean texts", "Lexicon creation of the boolean formats", New Func(Of FileInfo, ProjectInfo, List(Of LexiconConversionTaskInfo))(AddressOf LexiconizeGfxFormats)))
                    group.Tasks.Add(New Task(Me.m_ProjectInfo, "Creating lexicons on enumerations", "Lexicon creation of the enumerations", New Func(Of FileInfo, ProjectInfo, List(Of LexiconConversionTaskInfo))(AddressOf LexiconizeGfxEnumeraion)))
                    group.Tasks.Add(New Task(Me.m_ProjectInfo, "Creating lexicons on configuration assistant", "Lexicon creation of the configuration assistant folders", New Func(Of FileInfo, ProjectInfo, List(Of LexiconConversionTaskInfo))(AddressOf LexiconizeGfxAssistantSheets)))
                    group.Tasks.Add(New Task(Me.m_ProjectInfo, "Creating lexicons on variables", "Lexicon creation of the variable folders", New Func(Of FileInfo, ProjectInfo, List(Of LexiconConversionTaskInfo))(AddressOf LexiconizeVariables)))
                    group.Tasks.Add(New Task(Me.m_ProjectInfo, "Creating lexicons on favorite groups", "Lexicon creation of the favorite groups", New Func(Of FileInfo, ProjectInfo, List(Of LexiconConversionTaskInfo))(AddressOf LexiconizeFavoriteGroupNames)))
                    group.Tasks.Add(New Task(Me.m_ProjectInfo, "Creating lexicons on resources", "Lexicon creation of the resource name and descriptions", New Func(Of FileInfo, ProjectInfo, List(Of LexiconConversionTaskInfo))(AddressOf LexiconizeGfxResources)))
                    group.Tasks.Add(New Task(Me.m_ProjectInfo, "Creating lexicons on data tree", "Lexicon creation of the ECLYPSE Designer data tree", New Func(Of FileInfo, ProjectInfo, List(Of LexiconConversionTaskInfo))(AddressOf LexiconizeGfxDataTree)))
                    group.Tasks.Add(New Task(Me.m_ProjectInfo, "Creating lexicons on custom lexicons", "Lexicon creation of the custom lexicons", New Func(Of FileInfo, ProjectInfo, List(Of LexiconConversionTaskInfo))(AddressOf LexiconizeManualCustomText)))
                    Me.m_TaskGroups.Add(group)
                End If

                If Me.m_ProjectInfo.SnippetFiles.Count > 0 Then
                    group = New TaskGroup("Creating lexicons from snippet file", Me.m_ProjectInfo.SnippetFiles.ToArray)
                    group.Tasks.Add(New Task(Me.m_ProjectInfo, "Opening snippet files", "Opening snippet files", New Func(Of FileInfo, ProjectInfo, List(Of LexiconConversionTaskInfo))(AddressOf LoadFile)))
                    group.Tasks.Add(New Task(Me.m_ProjectInfo, "Creating lexicons on block tag", "Lexicon creation of the incomming/outgoing tag name", New Func(Of FileInfo, ProjectInfo, List(Of LexiconConversionTaskInfo))(AddressOf LexiconizeSnippetTags)))
                    group.Tasks.Add(New Task(Me.m_ProjectInfo, "Creating lexicons on boolean texts", "Lexicon creation of the boolean formats", New Func(Of FileInfo, ProjectInfo, List(Of LexiconConversionTaskInfo))(AddressOf LexiconizeSnippetFormats)))
                    group.Tasks.Add(New Task(Me.m_ProjectInfo, "Creating lexicons on enumerations", "Lexicon creation of the enumerations", New Func(Of FileInfo, ProjectInfo, List(Of LexiconConversionTaskInfo))(AddressOf LexiconizeSnippetEnumeraion)))
                    group.Tasks.Add(New Task(Me.m_ProjectInfo, "Creating lexicons on resources", "Lexicon creation of the resource name and descriptions", New Func(Of FileInfo, ProjectInfo, List(Of LexiconConversionTaskInfo))(AddressOf LexiconizeSnippetResources)))
                    Me.m_TaskGroups.Add(group)
                End If
            End If


            ' This must stay the last group so that the dictionary holds every entry gathered from
            ' the gfx and snippet files before it is saved.
            If (Me.ConversionTasks And LexiconConversionTasks.CreateExcelFile) > 0 Then
                group = New TaskGroup("Creating lexicon Excel file", {Me.m_ProjectInfo.LexiconFileInfo})
                group.Tasks.Add(New Task(Me.m_ProjectInfo, "Saving lexicon Excel file", "Saving lexicon Excel file", New Func(Of FileInfo, ProjectInfo, List(Of LexiconConversionTaskInfo))(AddressOf SaveFile)))
                Me.m_TaskGroups.Add(group)
            End If

        End Sub


        ''' <summary>
        ''' Counts one event per group, one per file and one per task on each file, matching the
        ''' calls Run makes at those levels. For example, a group with 3 files and 4 tasks gives 1 +
        ''' 3 + 12 = 16. Messages raised by OnSendMessage inside tasks come on top of this count.
        ''' </summary>
        Public Function GetExecutionTaskMaximumEventNumber() As Integer
            Dim nb As Integer = 0
            For Each group In Me.m_TaskGroups
                nb += 1
                For Each file In group.Files
                    nb += 1
                    For Each task In group.Tasks
                        nb += 1
                    Next
                Next
            Next
            Return nb
        End Function

        ''' <summary>
        ''' Runs group by group, then file by file, then task by task. For each task it logs a
        ''' "Running" entry on the file, executes the task, raises a progress event and appends a
        ''' result text built from the task's ExecutionResult.
        ''' </summary>
        Public Sub Run()
            For Each group In Me.m_TaskGroups
                Me.OnProgressing(group.Name, String.Format("Starting the {0}", group.Name), LexiconConversionStatus.Session)

                For Each file In group.Files
                    Me.OnProgressing(file.AddTaskInfo(group.Name, String.Format("Start {0} on {1}", group.Name, file.Name), LexiconConversionStatus.TaskStarted))

                    For Each task In group.Tasks
                        ' The cancel flag and the file's CannotProcessing are checked before each
                        ' task, so a failure in one task only stops the tasks that follow it.
                        If Not ProcessingCanceled AndAlso Not file.CannotProcessing Then

                            ' Task objects are reused for every file in the group, so the results
                            ' of the previous file are cleared before the next execution.
                            task.Results.Clear()
                            file.Infos.Add(New LexiconConversionTaskInfo(group.Name, String.Format("Running ""{0}""", task.Description), LexiconConversionStatus.None))
                            task.Execute(file)
                            ' TaskExecuted is ORed with the task's own result flags, so listeners
                            ' can tell a completed task from a session or start event and still
                            ' see its warnings or errors.
                            Me.OnProgressing(New LexiconConversionTaskInfo(group.Name, String.Format(CustomLexiconFormat, task.Description), LexiconConversionStatus.TaskExecuted Or task.ExecutionResult()))
                            file.Infos.Add(New LexiconConversionTaskInfo(group.Name, GetRunningResultText(task.Description, task.ExecutionResult()), task.ExecutionResult))
                        Else
                            ' Skipped tasks still produce one event and one Infos entry each,
                            ' which keeps the event count equal to
                            ' GetExecutionTaskMaximumEventNumber.
                            file.Infos.Add(OnSendMessage(file, group.Name, GetRunningResultText(task.Description, LexiconConversionStatus.TaskExecuted Or LexiconConversionStatus.Skipped), LexiconConversionStatus.TaskExecuted Or LexiconConversionStatus.Skipped))
                        End If
                    Next
                Next
            Next
            Threading.Thread.Sleep(1000)
        End Sub

        ''' <summary>
        ''' The cases are tested in order, so Error outranks Warning and Warning outranks Skipped. A
        ''' status of Warning Or Error gives "finished with error", and TaskExecuted Or Skipped
        ''' gives "was canceled".
        ''' </summary>
        Private Function GetRunningResultText(taskname As String, status As LexiconConversionStatus) As String
            Select Case True
                Case (status And LexiconConversionStatus.Error) > 0
                    Return String.Format("""{0}"" finished with error.", taskname)
                Case (status And LexiconConversionStatus.Warning) > 0
                    Return String.Format("""{0}"" has been run successfully with warning.", taskname)
                Case (status And LexiconConversionStatus.Skipped) > 0
                    Return String.Format("""{0}"" was canceled.", taskname)
                Case Else
                    Return String.Format("""{0}"" has been run successfully.", taskname)
            End Select
        End Function


        ''' <summary>
        ''' Writes the file only when its accumulated TaskStatus has no Error flag. Otherwise it
        ''' reports Skipped, so a partly translated file is not saved. Exceptions from Save are
        ''' reported with the Error status instead of being rethrown.
        ''' </summary>
        Private Function SaveFile(file As FileInfo, project As ProjectInfo) As List(Of LexiconConversionTaskInfo)
            Dim Result As New List(Of LexiconConversionTaskInfo)
            Try
                If (file.TaskStatus() And LexiconConversionStatus.Error) > 0 Then
                    Result.Add(OnSendMessage(file, String.Format("Canceted to save {2} file {0}.{1}", file.DisplayName, file.Extension, file.FileType), String.Format(String.Format("Canceled to save {0} file to {1}.", file.FileType, file.OutputFileName)), LexiconConversionStatus.Skipped))
                Else
                    file.Save()
                    Result.Add(OnSendMessage(file, String.Format("Saving {2} file {0}.{1}", file.DisplayName, file.Extension, file.FileType), String.Format(String.Format("Saved successfully {0} file to {1}.", file.FileType, file.OutputFileName)), LexiconConversionStatus.Success))
                End If
            Catch ex As Exception
                Result.Add(OnSendMessage(file, String.Format("Saving {2} file {0}.{1}", file.DisplayName, file.Extension, file.FileType), String.Format(String.Format("Saving {0} file error: {1}", file.FileType, ex.Message)), LexiconConversionStatus.Error))
            End Try
            Return Result
        End Function

        ''' <summary>
        ''' Builds the returned info and also raises the event immediately, with the file as sender.
        ''' The event message appends the title in parentheses, for example "Loaded gfx file
        ''' successfully. (Loading gfx file Plant.gfx)".
        ''' </summary>
        Private Function OnSendMessage(owner As FileInfo, title As String, message As String, status As LexiconConversionStatus) As LexiconConversionTaskInfo
            Dim Result As New LexiconConversionTaskInfo(title, message, status)
            ' Flags accumulate on owner.Result by OR and are never cleared here, so one Error
            ' stays visible to later checks such as the one in SaveFile.
            owner.Result = owner.Result Or status
            RaiseEvent LexiconConversionStatusUpdate(owner, New LexiconConversionInfoArgs(title, String.Format("{0} ({1})", message, title), status))

            Return Result
        End Function


        ''' <summary>
        ''' Every event is raised, but only those with a message are kept in m_Logs.
        ''' </summary>
        Public Sub OnProgressing(e As LexiconConversionInfoArgs)
            If Not String.IsNullOrEmpty(e.Message) Then
                Me.m_Logs.Add(e)
            End If
            RaiseEvent LexiconConversionStatusUpdate(Me, e)
        End Sub

        Public Sub OnProgressing(title As String, message As String, infoType As LexiconConversionStatus)
            Me.OnProgressing(New LexiconConversionInfoArgs(title, message, infoType))
        End Sub

        ''' <summary>
        ''' Task entry for zipped DG5 projects; any other file type returns an empty list. The inner
        ''' call passes the already cast archive, so overload resolution picks the
        ''' ProjectDG5ZipFileInfo overload below and not this method again.
        ''' </summary>
        Private Function TranslateDG5Files(value As FileInfo, project As ProjectInfo) As List(Of LexiconConversionTaskInfo)
            Dim Result As New List(Of LexiconConversionTaskInfo)
            Dim file = TryCast(value, ProjectDG5ZipFileInfo)

            If file Is Nothing Then
                Return Result
            End If
            Try
                Dim subResults = TranslateDG5Files(file, project)
                Result.AddRange(subResults)
                ' Per-inner-file results are also kept on the archive's summary, so they appear in
                ' the archive's report.
                file.TaskSummaryInfos.AddRange(subResults)
                ' This is reported as Success even when inner files failed. The wording from
                ' GetTextFromStatus, such as " with error", is what carries the real outcome.
                Result.Add(OnSendMessage(file, file.Description, String.Format(String.Format("Translated the DG5 project {0}",
                           GetTextFromStatus(file.TaskStatus(), "successfully"))), LexiconConversionStatus.Success))
            Catch ex As Exception
                Result.Add(OnSendMessage(file, file.Description, String.Format(String.Format("Translating DG5 project error: {0}", ex.Message)), LexiconConversionStatus.Error))
            End Try
            Return Result
        End Function

        ''' <summary>
        ''' Translates each inner DG5 file and then each inner JSON file, then adds it as a zip
        ''' entry built from the UTF-8 bytes of its translated text. The entry is added whether or
        ''' not anything changed, so the rebuilt archive keeps every file that translated without
        ''' throwing.
        ''' </summary>
        Private Function TranslateDG5Files(file As ProjectDG5ZipFileInfo, project As ProjectInfo) As List(Of LexiconConversionTaskInfo)
            Dim Result As New List(Of LexiconConversionTaskInfo)

            For Each f In file.DG5Files
                Try
                    Dim Info = TranslateDG5Text(f, project)
                    ' Encoding the text to UTF-8 bytes fixes the byte encoding of every rewritten
                    ' entry, regardless of how the entry was encoded originally.
                    Dim memstr = New MemoryStream(System.Text.Encoding.UTF8.GetBytes(f.Value))
                    file.ZipEntries.Add(New Braretix.Shared.Tools.ZipEntry(f.Name, memstr))

                    ' An inner file whose translation found nothing gets no success line, which
                    ' keeps unchanged files out of the report.
                    If Info.Count > 0 Then
                        f.Infos.AddRange(Info)
                        f.Infos.Add(
                            New LexiconConversionTaskInfo(f.Name,
                                String.Format(String.Format("Translated DG5 file {0}.{1} {2}.", f.DisplayName, f.Extension, GetTextFromStatus(f.TaskStatus(), "successfully."))),
                                LexiconConversionStatus.Success))
                    End If
                Catch ex As Exception
                    ' When an inner file throws, the error is recorded on the inner file and also
                    ' sent against the archive. Sending it against the archive ORs Error into the
                    ' archive's Result, which SaveFile's status check can then act on.
                    f.Infos.Add(
                        New LexiconConversionTaskInfo(f.Name,
                                String.Format(String.Format("Translating DG5 file error: {0}", ex.Message)), LexiconConversionStatus.Error))
                    Result.Add(OnSendMessage(file, file.Description, String.Format(String.Format("Translating DG5 file: ../{0} with error: {1}", f.Name, ex.Message)), LexiconConversionStatus.Error))
                End Try
            Next

            For Each f In file.JSonFiles
                Try
                    Dim Info = TranslateDG5Text(f, project)
                    Dim memstr = New MemoryStream(System.Text.Encoding.UTF8.GetBytes(f.Value))
                    file.ZipEntries.Add(New Braretix.Shared.Tools.ZipEntry(f.Name, memstr))

                    If Info.Count > 0 Then
                        f.Infos.AddRange(Info)
                        f.Infos.Add(
                            New LexiconConversionTaskInfo(f.Name,
                                String.Format(String.Format("Translated JSon file {0}.{1} {2}.", f.DisplayName, f.Extension, GetTextFromStatus(f.TaskStatus(), "successfully."))),
                                LexiconConversionStatus.Success))
                    End If
                Catch ex As Exception
                    f.Infos.Add(
                        New LexiconConversionTaskInfo(f.Name,
                                String.Format(String.Format("Translating JSon file error: {0}", ex.Message)), LexiconConversionStatus.Error))
                    Result.Add(OnSendMessage(file, file.Description, String.Format(String.Format("Translating JSon file: ../{0} with error: {1}", f.Name, ex.Message)), LexiconConversionStatus.Error))
                End Try
            Next

            Return Result
        End Function

        ''' <summary>
        ''' Finds binding paths in the raw text by splitting it on each header marker, translates
        ''' the folder and resource segments of each path, and joins the text back together. After
        ''' that it replaces any $[...]$ custom texts. A summary is returned only when at least one
        ''' binding or custom text was found.
        ''' </summary>
        Private Function TranslateDG5Text(value As FileInfo, project As ProjectInfo) As List(Of LexiconConversionTaskInfo)
            Dim Result As New List(Of LexiconConversionTaskInfo)
            ' This is an implicit narrowing conversion, so a FileInfo that is not a
            ' ProjectDG5FileInfo throws here. That exception reaches the caller's catch, or the
            ' Task runner for direct DG5 and JSON groups.
            Dim file As ProjectDG5FileInfo = value
            Dim lexicons = project.LexiconFileInfo.Lexicon
            Dim resourceKeys = project.LexiconFileInfo.ResourceKeys
            ' ResourceNameShouldPresent is chosen from the runtime type name containing "BG5". It
            ' decides whether a path without a resource name segment gets a warning and is dropped
            ' as a binding in TranslatePathText.
            Dim info As New LexiconConversionDG5TaskInfo(file.Name, True, LexiconConversionStatus.None) With {.ResourceNameShouldPresent = value.GetType.Name.Contains("BG5")}
            ' PathInfos is rebuilt on every call, so it only ever describes the bindings found in
            ' the current text.
            file.PathInfos.Clear()
            For Each keyvalue In GetDataHeaderAndSeparators(file)
                ' For example, with the header "path":"/Data/ and the separator ", the text
                ' {"path":"/Data/Floor1/Room/Temp","x":1} splits into two pieces. The second piece
                ' starts with Floor1/Room/Temp.
                Dim pieces = file.Value.Split(New String() {keyvalue.Key}, StringSplitOptions.None)
                Dim bindingCount As Integer = 0
                ' Piece 0 is whatever comes before the first header, so only the later pieces
                ' start with a path.
                For i = 1 To pieces.Length - 1
                    ' Only the text before the first separator is the path. The rest of the piece
                    ' is kept and rejoined with the same separator, so splitting and joining loses
                    ' nothing.
                    Dim pieceParts = pieces(i).Split(New String() {keyvalue.Value}, StringSplitOptions.None)
                    Dim path As New PathInfo(pieceParts(0).Split("/"c))
                    TranslatePathText(path, lexicons, info, resourceKeys)
                    ' Non-binding paths are left exactly as they were in the text, even if
                    ' TranslatePathText altered their segments.
                    If path.BindingPath Then
                        file.PathInfos.Add(path)
                        pieceParts(0) = String.Join("/", path.Value)
                        pieces(i) = String.Join(keyvalue.Value, pieceParts)
                        bindingCount += 1
                    End If
                Next


                ' The text is only reassembled when at least one binding was rewritten, which
                ' avoids rebuilding it for markers that held no binding.
                If bindingCount > 0 Then
                    info.BindingsFound += bindingCount
                    file.Value = String.Join(keyvalue.Key, pieces)
                End If
            Next
            Dim translatedText = String.Empty
            ' Runs after the binding pass, on the already rewritten text, so custom texts are
            ' replaced inside the result of the path translation.
            If Me.TryTranslateManualInputs(file.Value, lexicons, info, translatedText) Then
                file.Value = translatedText
            End If

            If info.CustomLexiconsFound > 0 OrElse info.BindingsFound > 0 Then
                Result.Add(info)
                value.TaskSummaryInfos.Add(info)
            End If
            Return Result
        End Function

        ''' <summary>
        ''' Returns header and separator pairs for the marker forms present in the text. One is an
        ''' escaped form, \"path\":\"/Data/ ending at \", found in JSON nested as a string. Another
        ''' is the same marker unescaped, ending at a plain quote. The last is an escaped point
        ''' reference ending at \". A text can match several forms, and each is processed in turn.
        ''' </summary>
        Private Function GetDataHeaderAndSeparators(file As FileInfo) As List(Of KeyValuePair(Of String, String))
            Dim Result As New List(Of KeyValuePair(Of String, String))

            If file.Value.Contains("\""path\"":\""/Data/") Then
                Result.Add(New KeyValuePair(Of String, String)("\""path\"":\""/Data/", "\"""))
            End If
            ' Removing every backslash from the escaped marker yields the plain JSON form, so both
            ' nesting levels are handled by the same splitting code.
            If file.Value.Contains("\""path\"":\""/Data/".Replace("\", "")) Then
                Result.Add(New KeyValuePair(Of String, String)("\""path\"":\""/Data/".Replace("\", ""), "\""".Replace("\", "")))
            End If
            If file.Value.Contains("\""type\"":\""point\"",\""point\"":\""") Then
                Result.Add(New KeyValuePair(Of String, String)("\""type\"":\""point\"",\""point\"":\""", "\"""))
            End If

            Return Result
        End Function


        ''' <summary>
        ''' Works backward from the last segment until it finds one that ResourceKeys knows. That
        ''' segment is the resource name, and only the segments before it are handled as folder
        ''' names. Without a match, every segment is handled as a folder.
        ''' </summary>
        Private Sub TranslatePathText(path As PathInfo, lexicon As Dictionary(Of String, String), info As LexiconConversionDG5TaskInfo, keys As Dictionary(Of String, String))
            Dim resourceNameFound As Boolean
            ' Segments are decoded for the lookup, and translations are encoded back with ToText
            ' before being stored into path.Value. The texts array keeps the original decoded
            ' values for the warnings.
            Dim texts = Encoding.DG5.FromTexts(path.Value)

            Dim text = texts(texts.Length - 1)
            Dim changed As Boolean = False
            Dim lastId As Integer = texts.Length - 1
            Dim i As Integer = texts.Length - 1

            While i >= 0
                text = texts(i)
                ' keys maps a decoded segment to its lexicon key. The lexicon then maps that key
                ' to the translation, so a resource name is translated in two lookups.
                If keys.ContainsKey(text) Then

                    If lexicon.ContainsKey(keys.Item(text)) Then
                        If Not String.IsNullOrEmpty(lexicon.Item(keys.Item(text))) Then
                            path.Value(i) = Encoding.DG5.ToText(lexicon.Item(keys.Item(text)))
                            info.BindingResourceNamesChanged += 1
                            changed = True
                        Else
                            info.UpdateInfo(
                                                   "{2}The binding '{0}'{1} resource name found in lexicons but the lexicon value is null.",
                                                   {String.Join("/", texts), CustomLexiconFormat, "---> "}, 1,
                                                   LexiconConversionStatus.Warning)
                        End If
                    End If

                    info.BindingResourceNamesFound += 1
                    ' Only the first match from the end counts. For Floor1/Room/Temp where Temp is
                    ' a resource, lastId becomes 1 and Floor1 and Room are treated as folders.
                    lastId = i - 1
                    resourceNameFound = True
                    Exit While
                End If
                i -= 1
            End While

            ' Each folder is looked up by EnvysionTreeFolderKeyFormat. Missing keys and empty
            ' values both leave the segment unchanged and add a warning.
            For folderIndex As Integer = 0 To lastId

                text = texts(folderIndex)
                Dim key = String.Format(EnvysionTreeFolderKeyFormat, text)

                If lexicon.ContainsKey(key) Then
                    If Not String.IsNullOrEmpty(lexicon.Item(key)) Then
                        path.PathChangedCount += 1
                        path.Value(folderIndex) = Encoding.DG5.ToText(lexicon.Item(key))
                        info.BindingFolderNamesChanged += 1
                        changed = True
                    Else
                        info.UpdateInfo(
                            "{2}The binding folder name '{0}'{1} was found in lexicons but the lexicon value is null.",
                            {text, CustomLexiconFormat, "---> "}, 1,
                            LexiconConversionStatus.Warning)
                    End If
                Else
                    info.UpdateInfo(
                        "{2}The binding folder name '{0}'{1} was not found in lexicons",
                        {text, CustomLexiconFormat, "---> "}, 1,
                        LexiconConversionStatus.Warning)
                End If
                info.BindingFolderNamesFound += 1
            Next
            ' BindingsChanged counts paths, not segments, so a path with three translated folders
            ' adds 1.
            info.BindingsChanged += If(changed, 1, 0)
            If Not resourceNameFound AndAlso path.Value.Length > 1 AndAlso info.ResourceNameShouldPresent Then
                info.UpdateInfo(
                    "{2}The binding '{0}'{1} doesn't contain resource name defined in lexicons",
                    {String.Join("/", texts), CustomLexiconFormat, "---> "}, 1,
                    LexiconConversionStatus.Warning)


            End If
            ' A path counts as a binding when it has a resource name, more than one segment, or
            ' comes from a file that does not require a resource name. In a file that does require
            ' one, a single segment such as "Temp" with no resource match is therefore not a
            ' binding.
            path.BindingPath = (resourceNameFound OrElse path.Value.Length > 1 OrElse Not info.ResourceNameShouldPresent)
        End Sub


        ''' <summary>
        ''' Adds the true text only if its key is new, and counts only those additions in
        ''' ItemsChanged. The false text key is written every time, but it can only ever hold the
        ''' same FalseText, because that text is part of the key.
        ''' </summary>
        Private Sub LexiconizeBooleanFormat(format As Model.Shapes.Blocks.BooleanFormat, lexicon As Dictionary(Of String, String), taskInfo As LexiconConversionTaskGroupInfo)
            If Not lexicon.ContainsKey(String.Format(BooleanFormatKeyPartTrue, format.TrueText, format.FalseText)) Then
                lexicon(String.Format(BooleanFormatKeyPartTrue, format.TrueText, format.FalseText)) = format.TrueText
                taskInfo.ItemsChanged += 1
            End If
            taskInfo.UpdateInfo("{3}The boolean format '{0}/{1}'{2} was created into lexicons",
                                            {format.TrueText, format.FalseText, CustomLexiconFormat, "---> "}, 2)
            taskInfo.ItemsFound += 1
            lexicon(String.Format(BooleanFormatKeyPartFalse, format.TrueText, format.FalseText)) = format.FalseText
        End Sub

        ''' <summary>
        ''' Succeeds only when both keys exist and both values are non-empty, so a half translated
        ''' pair never changes a format. The new texts go on a clone returned through result, which
        ''' leaves the original format object untouched.
        ''' </summary>
        Private Function TranslateBooleanFormat(format As Model.Shapes.Blocks.BooleanFormat, lexicon As Dictionary(Of String, String), info As LexiconConversionTaskGroupInfo, ByRef result As Model.Shapes.Blocks.BooleanFormat) As Boolean
            Dim keyvalue = String.Format(BooleanFormatKeyPartTrue, format.TrueText, format.FalseText)
            Dim keynovalue = String.Format(BooleanFormatKeyPartFalse, format.TrueText, format.FalseText)
            ' Every boolean format seen is counted as found, whether or not it is translated.
            info.ItemsFound += 1
            If lexicon.ContainsKey(keyvalue) AndAlso lexicon.ContainsKey(keynovalue) Then
                If String.IsNullOrEmpty(lexicon.Item(keyvalue)) OrElse String.IsNullOrEmpty(lexicon.Item(keynovalue)) Then
                    info.UpdateInfo("{3}The boolean format '{0}/{1}'{2} was found in lexicons but the lexicon value is null",
                        {format.TrueText, format.FalseText, CustomLexiconFormat, "---> "}, 2, LexiconConversionStatus.Warning)
                    Return False
                Else
                    result = format.Clone()
                    result.TrueText = lexicon.Item(keyvalue)
                    result.FalseText = lexicon.Item(keynovalue)
                    info.ItemsChanged += 1
                    Return True
                End If
            Else
                info.UpdateInfo("{3}The boolean format '{0}/{1}'{2} was not found in lexicons",
                    {format.TrueText, format.FalseText, CustomLexiconFormat, "---> "}, 2, LexiconConversionStatus.Warning)
                Return False
            End If

        End Function

        ''' <summary>
        ''' Only BooleanFormat takes part in lexicon creation; any other port format is ignored and
        ''' not counted.
        ''' </summary>
        Private Sub LexiconizePortFormat(format As Model.Shapes.Blocks.PortFormat, lexicon As Dictionary(Of String, String), taskInfo As LexiconConversionTaskGroupInfo)
            Select Case True
                Case TypeOf format Is Model.Shapes.Blocks.BooleanFormat
                    LexiconizeBooleanFormat(format, lexicon, taskInfo)
            End Select
        End Sub

        ''' <summary>
        ''' Returns False for non-boolean formats without touching result or the counters, so
        ''' callers must only use result after a True return.
        ''' </summary>
        Private Function CanTranslatePortFormat(format As Model.Shapes.Blocks.PortFormat, lexicon As Dictionary(Of String, String), info As LexiconConversionTaskGroupInfo, ByRef result As Model.Shapes.Blocks.BooleanFormat) As Boolean
            Select Case True
                Case TypeOf format Is Model.Shapes.Blocks.BooleanFormat
                    Return TranslateBooleanFormat(format, lexicon, info, result)
                Case Else
                    Return False
            End Select
        End Function

        ''' <summary>
        ''' Each gfx task calls OpenOnProjectMode before reading the project model; the snippet
        ''' variants read their collections directly.
        ''' </summary>
        Private Function LexiconizeGfxFormats(value As FileInfo, project As ProjectInfo) As List(Of LexiconConversionTaskInfo)
            Dim gfx = TryCast(value, ProjectGFXFileInfo)
            If gfx Is Nothing Then
                Return New List(Of LexiconConversionTaskInfo)
            End If
            gfx.OpenOnProjectMode()

            Return LexiconizeFormats(gfx.Project.ResourceManager.UsedResources.ToArray, gfx.Shapes.ToArray, gfx, project)
        End Function
        Private Function LexiconizeSnippetFormats(value As FileInfo, project As ProjectInfo) As List(Of LexiconConversionTaskInfo)
            Dim snippet = TryCast(value, SnippetFileInfo)
            If snippet Is Nothing Then
                Return New List(Of LexiconConversionTaskInfo)
            End If

            Return LexiconizeFormats(snippet.Resources.ToArray, snippet.Shapes.ToArray, snippet, project)
        End Function


        ''' <summary>
        ''' Gathers boolean formats from the used resources and then from every block's output and
        ''' input ports, all into one counter object. Any exception stops the scan and is reported
        ''' as a single error for the file.
        ''' </summary>
        Private Function LexiconizeFormats(resources As Model.Configuration.ResourceUsageInfo(), shapes As Model.Shapes.Shape(), ByVal file As FileInfo, project As ProjectInfo) As List(Of LexiconConversionTaskInfo)
            Dim Result As New List(Of LexiconConversionTaskInfo)
            Dim lexicon As Dictionary(Of String, String) = project.LexiconFileInfo.Lexicon
            Try
                Dim taskInfo As New LexiconConversionTaskGroupInfo(file.Description, "Total boolean format lexicons created: {1} on {0}", LexiconConversionStatus.None)

                For Each resource In resources
                    LexiconizePortFormat(resource.ResourceFormat, lexicon, taskInfo)
                Next

                'Port of blocks formats.
                For Each shape In shapes
                    Dim block = TryCast(shape, Model.Shapes.Blocks.Block)
                    If Not block Is Nothing Then
                        For Each port In block.OutputPorts
                            LexiconizePortFormat(port.Format, lexicon, taskInfo)
                        Next
                        For Each port In block.InputPorts
                            LexiconizePortFormat(port.Format, lexicon, taskInfo)
                        Next
                    End If
                Next

                Result.Add(taskInfo)
                file.TaskSummaryInfos.Add(taskInfo)
            Catch ex As Exception
                Result.Add(OnSendMessage(file, file.Description, String.Format(String.Format("Creating boolean format lexicons error: {0}", ex.Message)), LexiconConversionStatus.Error))
            End Try

            Return Result
        End Function

        Private Function LexiconizeGfxEnumeraion(value As FileInfo, project As ProjectInfo) As List(Of LexiconConversionTaskInfo)
            Dim gfx = TryCast(value, ProjectGFXFileInfo)
            If gfx Is Nothing Then
                Return New List(Of LexiconConversionTaskInfo)
            End If
            gfx.OpenOnProjectMode()

            Return LexiconizeEnumeraion(gfx.Project.CustomEnumerations.Enumerations.ToArray, gfx, project)
        End Function
        Private Function LexiconizeSnippetEnumeraion(value As FileInfo, project As ProjectInfo) As List(Of LexiconConversionTaskInfo)
            Dim snippet = TryCast(value, SnippetFileInfo)
            If snippet Is Nothing Then
                Return New List(Of LexiconConversionTaskInfo)
            End If

            Return LexiconizeEnumeraion(snippet.Enumerations.ToArray, snippet, project)
        End Function

        ''' <summary>
        ''' Lexiconizes each enumeration through LexiconizeEnumFormat, sharing one counter object.
        ''' The exception's base message is reported, so an error wrapped in an inner exception
        ''' shows its root cause.
        ''' </summary>
        Private Function LexiconizeEnumeraion(enumerations As Enumeration(), ByVal file As FileInfo, project As ProjectInfo) As List(Of LexiconConversionTaskInfo)
            Dim Result As New List(Of LexiconConversionTaskInfo)

            Dim Lexicon As Dictionary(Of String, String) = project.LexiconFileInfo.Lexicon
            Try
                Dim taskInfo = New LexiconConversionEnumerationTaskInfo(file.DisplayName, False, LexiconConversionStatus.None)
                For Each enume In enumerations
                    LexiconizeEnumFormat(enume, Lexicon, taskInfo)
                Next
                Result.Add(taskInfo)
                file.TaskSummaryInfos.Add(taskInfo)
            Catch ex As Exception
                Result.Add(OnSendMessage(file, file.Description, String.Format(String.Format("Creating enumeration lexicons error: {0}", ex.GetBaseException().Message)), LexiconConversionStatus.Error))
            End Try
            Return Result
        End Function

        Private Function LexiconizeGfxTags(value As FileInfo, project As ProjectInfo) As List(Of LexiconConversionTaskInfo)
            Dim gfx = TryCast(value, ProjectGFXFileInfo)
            If gfx Is Nothing Then
                Return New List(Of LexiconConversionTaskInfo)
            End If
            gfx.OpenOnProjectMode()

            Return LexiconizeTags(gfx.Shapes.ToArray, gfx, project)
        End Function

        Private Function LexiconizeSnippetTags(value As FileInfo, project As ProjectInfo) As List(Of LexiconConversionTaskInfo)
            Dim snippet = TryCast(value, SnippetFileInfo)
            If snippet Is Nothing Then
                Return New List(Of LexiconConversionTaskInfo)
            End If

            Return LexiconizeTags(snippet.Shapes.ToArray, snippet, project)
        End Function


        ''' <summary>
        ''' Records every non-empty incoming or outgoing tag name under BlockTagFormat and keeps
        ''' entries that already exist. Tags with empty names are neither added nor counted.
        ''' </summary>
        Private Function LexiconizeTags(shapes As Model.Shapes.Shape(), ByVal file As FileInfo, project As ProjectInfo) As List(Of LexiconConversionTaskInfo)
            Dim Result As New List(Of LexiconConversionTaskInfo)
            Dim Lexicon As Dictionary(Of String, String) = project.LexiconFileInfo.Lexicon
            Try
                Dim taskInfo = New LexiconConversionEnumerationTaskInfo(file.DisplayName, False, LexiconConversionStatus.None)
                For Each shape In shapes
                    Dim name As String = String.Empty
                    Dim tagin = TryCast(shape, Model.Shapes.Blocks.IncomingTag)
                    If Not tagin Is Nothing Then
                        name = tagin.TagName
                    End If
                    Dim tagout = TryCast(shape, Model.Shapes.Blocks.OutgoingTag)
                    If Not tagout Is Nothing Then
                        name = tagout.TagName
                    End If
                    If Not String.IsNullOrEmpty(name) Then
                        If Not project.LexiconFileInfo.Lexicon.ContainsKey(String.Format(BlockTagFormat, name)) Then
                            project.LexiconFileInfo.Lexicon(String.Format(BlockTagFormat, name)) = name
                            taskInfo.ItemsChanged += 1
                        End If
                        taskInfo.ItemsFound += 1
                    End If
                Next
                Result.Add(taskInfo)
                file.TaskSummaryInfos.Add(taskInfo)
            Catch ex As Exception
                Result.Add(OnSendMessage(file, file.Description, String.Format(String.Format("Creating block tag lexicons error: {0}", ex.Message)), LexiconConversionStatus.Error))
            End Try
            Return Result
        End Function
        Private Function TranslateGfxTags(value As FileInfo, project As ProjectInfo) As List(Of LexiconConversionTaskInfo)
            Dim gfx = TryCast(value, ProjectGFXFileInfo)
            If gfx Is Nothing Then
                Return New List(Of LexiconConversionTaskInfo)
            End If
            gfx.OpenOnProjectMode()

            Return TranslateTags(gfx.Shapes.ToArray, gfx, project)
        End Function

        Private Function TranslateSnippetTags(value As FileInfo, project As ProjectInfo) As List(Of LexiconConversionTaskInfo)
            Dim snippet = TryCast(value, SnippetFileInfo)
            If snippet Is Nothing Then
                Return New List(Of LexiconConversionTaskInfo)
            End If

            Return TranslateTags(snippet.Shapes.ToArray, snippet, project)
        End Function

        ''' <summary>
        ''' Replaces a tag name only when its key has a non-empty value. Missing or empty entries
        ''' leave the name as it is without adding a warning, although the tag is still counted as
        ''' found.
        ''' </summary>
        Private Function TranslateTags(shapes As Model.Shapes.Shape(), ByVal file As FileInfo, project As ProjectInfo) As List(Of LexiconConversionTaskInfo)
            Dim Result As New List(Of LexiconConversionTaskInfo)
            Dim lexicon As Dictionary(Of String, String) = project.LexiconFileInfo.Lexicon
            Try
                Dim taskInfo = New LexiconConversionEnumerationTaskInfo(file.DisplayName, False, LexiconConversionStatus.None)
                For Each Shape In shapes
                    If IsBlockTag(Shape) Then
                        ' The key is built from the current tag name, so it has to match the
                        ' untranslated name that LexiconizeTags recorded.
                        Dim key = String.Format(BlockTagFormat, GetTagName(Shape))
                        If lexicon.ContainsKey(key) AndAlso Not String.IsNullOrEmpty(lexicon(key)) Then
                            SetTagName(Shape, lexicon(key))
                            taskInfo.ItemsChanged += 1
                        End If
                        taskInfo.ItemsFound += 1
                    End If
                Next
                Result.Add(taskInfo)
                file.TaskSummaryInfos.Add(taskInfo)
            Catch ex As Exception
                Result.Add(OnSendMessage(file, file.Description, String.Format("Translating block tag lexicons error: {0}", ex.GetBaseException().Message), LexiconConversionStatus.Error))
            End Try
            Return Result
        End Function

        ''' <summary>
        ''' This check has to stay in line with GetTagName and SetTagName, which handle exactly the
        ''' same two shape types.
        ''' </summary>
        Private Function IsBlockTag(shape As Model.Shapes.Shape) As Boolean
            Return TypeOf shape Is Model.Shapes.Blocks.IncomingTag OrElse
                   TypeOf shape Is Model.Shapes.Blocks.OutgoingTag

        End Function

        Private Function GetTagName(shape As Model.Shapes.Shape) As String
            Dim tagin = TryCast(shape, Model.Shapes.Blocks.IncomingTag)
            If Not tagin Is Nothing Then
                Return tagin.TagName
            End If
            Dim tagout = TryCast(shape, Model.Shapes.Blocks.OutgoingTag)
            If Not tagout Is Nothing Then
                Return tagout.TagName
            End If
            ' Shapes that are not tags yield an empty name. LexiconizeTags skips empty names, so
            ' no key is ever built for them.
            Return String.Empty
        End Function
        Private Sub SetTagName(shape As Model.Shapes.Shape, tagName As String)
            Dim tagin = TryCast(shape, Model.Shapes.Blocks.IncomingTag)
            If Not tagin Is Nothing Then
                tagin.TagName = tagName
                Return
            End If
            Dim tagout = TryCast(shape, Model.Shapes.Blocks.OutgoingTag)
            If Not tagout Is Nothing Then
                tagout.TagName = tagName
            End If

        End Sub

        Private Function TranslateGfxFormats(value As FileInfo, project As ProjectInfo) As List(Of LexiconConversionTaskInfo)
            Dim gfx = TryCast(value, ProjectGFXFileInfo)
            If gfx Is Nothing Then
                Return New List(Of LexiconConversionTaskInfo)
            End If
            gfx.OpenOnProjectMode()

            Return TranslateFormats(gfx.Project.ResourceManager.UsedResources.ToArray, gfx.Shapes.ToArray, gfx, project)
        End Function

        Private Function TranslateSnippetFormats(value As FileInfo, project As ProjectInfo) As List(Of LexiconConversionTaskInfo)
            Dim snippet = TryCast(value, SnippetFileInfo)
            If snippet Is Nothing Then
                Return New List(Of LexiconConversionTaskInfo)
            End If

            Return TranslateFormats(snippet.Resources.ToArray, snippet.Shapes.ToArray, snippet, project)
        End Function

        ''' <summary>
        ''' Collects every planned format change first and only applies them afterwards, so an
        ''' exception during the lookups leaves the model unchanged. The warning status is passed
        ''' when the counter object is created.
        ''' </summary>
        Private Function TranslateFormats(resources As Model.Configuration.ResourceUsageInfo(), shapes As Model.Shapes.Shape(), ByVal file As FileInfo, project As ProjectInfo) As List(Of LexiconConversionTaskInfo)
            Dim Result As New List(Of LexiconConversionTaskInfo)

            Dim Lexicon As Dictionary(Of String, String) = project.LexiconFileInfo.Lexicon
            Dim taskInfo As LexiconConversionTaskGroupInfo = Nothing
            Try
                taskInfo = New LexiconConversionTaskGroupInfo(file.Description, "Total boolean format lexicons translated: {1} on {0}", LexiconConversionStatus.None, LexiconConversionStatus.Warning)
                Dim resourcesformat = Me.GetResourcesToChangeFormat(resources, Lexicon, taskInfo)
                Dim portformat = Me.GetPortsToChangeFormat(shapes, Lexicon, taskInfo)

                ' Ports and resources receive the cloned, translated formats here. The formats are
                ' replaced, not edited in place.
                For Each kvp In portformat
                    kvp.Key.Format = kvp.Value
                Next

                For Each kvp In resourcesformat
                    kvp.Key.ResourceFormat = kvp.Value
                Next
                Result.Add(taskInfo)
                file.TaskSummaryInfos.Add(taskInfo)
            Catch ex As Exception
                Result.Add(OnSendMessage(file, file.Description, String.Format(String.Format("Translating boolean format lexicons error: {0}", ex.Message)), LexiconConversionStatus.Error))
                Return Result
            End Try

            Return Result
        End Function

        ''' <summary>
        ''' Translates clones of each snippet enumeration, then copies names and member texts back
        ''' onto the originals by matching Key. Enumerations with nothing translated are absent from
        ''' the dictionary and stay as they were.
        ''' </summary>
        Private Function TranslateSnippetEnumerations(value As FileInfo, project As ProjectInfo) As List(Of LexiconConversionTaskInfo)
            Dim Result As New List(Of LexiconConversionTaskInfo)
            Dim lexicon As Dictionary(Of String, String) = project.LexiconFileInfo.Lexicon
            Dim taskInfo As LexiconConversionEnumerationTaskInfo = Nothing
            Dim snippet = TryCast(value, SnippetFileInfo)
            If snippet Is Nothing Then
                Return Result
            End If
            Try
                taskInfo = New LexiconConversionEnumerationTaskInfo(snippet.DisplayName, True, LexiconConversionStatus.None)
                Dim enums As New Dictionary(Of String, Enumeration)
                For Each en In snippet.Enumerations
                    FillTranslatedEnumFormat(en, lexicon, taskInfo, enums)
                Next
                ' Copying back starts only after every enumeration has been looked up under its
                ' original name, so a rename cannot affect another enumeration's lookup.
                For Each en In snippet.Enumerations
                    Dim translated As Enumeration = Nothing
                    If enums.TryGetValue(en.Key, translated) Then CopyTranslatedEnumeration(en, translated)
                Next
                Result.Add(taskInfo)
                snippet.TaskSummaryInfos.Add(taskInfo)
            Catch ex As Exception
                Result.Add(OnSendMessage(snippet, snippet.Description, String.Format(String.Format("Translating snippet enumeration lexicons error: {0}", ex.Message)), LexiconConversionStatus.Error))
            End Try
            Return Result
        End Function

        ''' <summary>
        ''' The enumeration takes the translated name and the TextValue of each member by position.
        ''' </summary>
        Private Shared Sub CopyTranslatedEnumeration(target As Enumeration, translated As Enumeration)
            ' The translated enumeration is FillTranslatedEnumFormat's clone of an enumeration
            ' with the same key, which keeps the member indexes aligned.
            target.Name = translated.Name
            For index As Integer = 0 To target.Members.Count - 1
                target.Members.Item(index).TextValue = translated.Members.Item(index).TextValue
            Next
        End Sub

        ''' <summary>
        ''' Same two-phase approach as the snippet version, except that targets are found through
        ''' GetEnumerationFromKey. Keys with no enumeration are skipped.
        ''' </summary>
        Private Function TranslateGfxEnumerations(file As FileInfo, project As ProjectInfo) As List(Of LexiconConversionTaskInfo)
            Dim Result As New List(Of LexiconConversionTaskInfo)
            Dim gfx = TryCast(file, ProjectGFXFileInfo)
            If gfx Is Nothing Then
                Return Result
            End If
            Try
                Dim taskInfo = New LexiconConversionEnumerationTaskInfo(gfx.DisplayName, True, LexiconConversionStatus.None)
                Dim enums As New Dictionary(Of String, Enumeration)
                For Each en In gfx.Project.CustomEnumerations.Enumerations
                    FillTranslatedEnumFormat(en, project.LexiconFileInfo.Lexicon, taskInfo, enums)
                Next

                For Each kvp In enums
                    Dim enume = gfx.Project.CustomEnumerations.GetEnumerationFromKey(kvp.Key)
                    If Not enume Is Nothing Then
                        CopyTranslatedEnumeration(enume, kvp.Value)
                    End If
                Next
                Result.Add(taskInfo)
                gfx.TaskSummaryInfos.Add(taskInfo)
            Catch ex As Exception
                Result.Add(OnSendMessage(gfx, gfx.Description, String.Format(String.Format("Translating enumeration lexicons error: {0}", ex.Message)), LexiconConversionStatus.Error))
            End Try
            Return Result
        End Function

        ''' <summary>
        ''' Maps each resource whose format can be translated to its new format. Resources without a
        ''' translation are absent, so applying the map leaves them unchanged.
        ''' </summary>
        Private Function GetResourcesToChangeFormat(resources As Model.Configuration.ResourceUsageInfo(), lexicon As Dictionary(Of String, String), info As LexiconConversionTaskGroupInfo) As Dictionary(Of Model.Configuration.ResourceUsageInfo, Model.Shapes.Blocks.BooleanFormat)
            Dim Result As New Dictionary(Of Model.Configuration.ResourceUsageInfo, Model.Shapes.Blocks.BooleanFormat)
            Dim f As Model.Shapes.Blocks.BooleanFormat = Nothing
            For Each res In resources
                If Me.CanTranslatePortFormat(res.ResourceFormat, lexicon, info, f) Then
                    Result(res) = f
                End If
            Next
            Return Result
        End Function

        ''' <summary>
        ''' Same mapping for block ports, outputs before inputs. Each port is a dictionary key, so a
        ''' port yielded twice keeps its last planned format.
        ''' </summary>
        Private Function GetPortsToChangeFormat(shapes As Model.Shapes.Shape(), lexicon As Dictionary(Of String, String), info As LexiconConversionTaskGroupInfo) As Dictionary(Of Model.Shapes.Blocks.IPort, Model.Shapes.Blocks.BooleanFormat)
            Dim Result As New Dictionary(Of Model.Shapes.Blocks.IPort, Model.Shapes.Blocks.BooleanFormat)
            Dim f As Model.Shapes.Blocks.BooleanFormat = Nothing
            For Each shape In shapes
                Dim block = TryCast(shape, Model.Shapes.Blocks.Block)
                If Not block Is Nothing Then
                    For Each out In block.OutputPorts
                        If Me.CanTranslatePortFormat(out.Format, lexicon, info, f) Then
                            Result(out) = f
                        End If
                    Next
                    For Each inc In block.InputPorts
                        If Me.CanTranslatePortFormat(inc.Format, lexicon, info, f) Then
                            Result(inc) = f
                        End If
                    Next
                End If
            Next
            Return Result
        End Function
        ''' <summary>
        ''' For an enumeration Mode with members Off and Auto, this stores three entries. They are
        ''' the Name key mapped to "Mode", Member[1] mapped to "Off" and Member[2] mapped to "Auto".
        ''' Existing entries are kept, and the Changed counters count only new keys.
        ''' </summary>
        Private Sub LexiconizeEnumFormat(enume As Model.CustomEnumerations.Enumeration, Lexicon As Dictionary(Of String, String), taskinfo As LexiconConversionEnumerationTaskInfo)
            If Not Lexicon.ContainsKey(String.Format(EnumerationKeyNameFormat, enume.Name)) Then
                Lexicon(String.Format(EnumerationKeyNameFormat, enume.Name)) = enume.Name
                taskinfo.EnumerationsChanged += 1
            End If
            taskinfo.UpdateInfo("{0}Lexicons from custom enumeration '{1}' were created.", {"---> ", enume.Name, ""}, 2)

            taskinfo.EnumerationsFound += 1
            Dim index As Integer = 1
            For Each m In enume.Members
                If Not Lexicon.ContainsKey(String.Format(EnumerationKeyMemberFormat, enume.Name, index)) Then
                    Lexicon(String.Format(EnumerationKeyMemberFormat, enume.Name, index)) = m.TextValue
                    taskinfo.EnumMemberChanged += 1
                End If
                index += 1

                taskinfo.EnumMemberFound += 1
                taskinfo.UpdateInfo("{0}Lexicons from custom enumeration '{1}' members{2} were created.", {"---> ", enume.Name, CustomLexiconFormat}, 2)

            Next
        End Sub


        ''' <summary>
        ''' Translates a clone and adds it to returnEnums under the original Key only if the name or
        ''' at least one member changed. Missing and empty entries give warnings, and the original
        ''' enumeration is never edited here.
        ''' </summary>
        Private Sub FillTranslatedEnumFormat(enume As Model.CustomEnumerations.Enumeration, lexicon As Dictionary(Of String, String), taskInfo As LexiconConversionEnumerationTaskInfo, returnEnums As Dictionary(Of String, Model.CustomEnumerations.Enumeration))
            Dim changed As Boolean = False
            Dim result = enume.Clone
            ' The original name is captured before any rename, so the member keys below still use
            ' the name under which LexiconizeEnumFormat stored them.
            Dim enumname = enume.Name

            If lexicon.ContainsKey(String.Format(EnumerationKeyNameFormat, enumname)) Then
                If Not String.IsNullOrEmpty(lexicon(String.Format(EnumerationKeyNameFormat, enumname))) Then
                    result.Name = lexicon(String.Format(EnumerationKeyNameFormat, enumname))
                    taskInfo.EnumerationsChanged += 1
                    changed = True
                Else
                    taskInfo.UpdateInfo(
                        "{0}The custom enumeration's name '{1}' was found in lexicons but the lexicon value is null.",
                        {"---> ", enumname, ""}, 2,
                        LexiconConversionStatus.Warning)
                End If
            Else
                taskInfo.UpdateInfo(
                    "{0}The custom enumeration's name '{1}' was not found in lexicons",
                    {"---> ", enumname, ""}, 2,
                    LexiconConversionStatus.Warning)
            End If
            taskInfo.EnumerationsFound += 1
            Dim index As Integer = 1
            For Each enumm In result.Members
                If lexicon.ContainsKey(String.Format(EnumerationKeyMemberFormat, enumname, index)) Then
                    If Not String.IsNullOrEmpty(lexicon(String.Format(EnumerationKeyMemberFormat, enumname, index))) Then
                        enumm.TextValue = lexicon(String.Format(EnumerationKeyMemberFormat, enumname, index))
                        taskInfo.EnumMemberChanged += 1
                        changed = True
                    Else
                        taskInfo.UpdateInfo(
                            "{0}The custom enumeration '{1}' member '{2}' was found in lexicons but the lexicon value is null.",
                            {"---> ", enumname, index, ""}, 3,
                            LexiconConversionStatus.Warning)
                    End If
                Else
                    taskInfo.UpdateInfo(
                        "{0}The custom enumeration '{1}' member '{2}' was not found in lexicons",
                        {"---> ", enumname, index, ""}, 3,
                        LexiconConversionStatus.Warning)
                End If
                index += 1
                taskInfo.EnumMemberFound += 1
            Next

            If changed Then
                returnEnums(enume.Key) = result
            End If
        End Sub

        ''' <summary>
        ''' Walks each layout document's tree from the explorer bar items level downward and records
        ''' each folder name. The summary is returned only when at least one menu was found, so
        ''' projects without an assistant add no line.
        ''' </summary>
        Private Function LexiconizeGfxAssistantSheets(value As FileInfo, project As ProjectInfo) As List(Of LexiconConversionTaskInfo)
            Dim Result As New List(Of LexiconConversionTaskInfo)
            Dim gfx = TryCast(value, ProjectGFXFileInfo)
            If gfx Is Nothing Then
                Return Result
            End If
            Try
                gfx.OpenOnProjectMode()
                Dim taskInfo = New LexiconConversionConfigAssistantTaskInfo(gfx.DisplayName, False, LexiconConversionStatus.None)
                For Each Doc In gfx.Project.Documents
                    Dim gfxdoc = TryCast(Doc, Layout.Default.Documents.DefaultLayoutDocument)
                    If Not gfxdoc Is Nothing Then
                        For Each node In gfxdoc.LayoutTree.ChildNodes
                            LexiconizeAssistantSheetNode(node, GetType(Layout.Default.Documents.LayoutTree.DefaultLayoutExplorerBarItemsNode), project.LexiconFileInfo.Lexicon, taskInfo, gfxdoc.Name)
                        Next
                    End If
                Next
                If taskInfo.MenusFound > 0 Then
                    Result.Add(taskInfo)
                    gfx.TaskSummaryInfos.Add(taskInfo)
                End If
            Catch ex As Exception
                Result.Add(OnSendMessage(gfx, gfx.Description, String.Format(String.Format("Creating  configuration assistant lexicons error: {0}", ex.Message)), LexiconConversionStatus.Error))
            End Try
            Return Result
        End Function

        ''' <summary>
        ''' Renames every descendant of the searched type and then recurses with the next type from
        ''' ConfigurationAssistantHelper.GetDescendantType. It stops when GetDescendantType returns
        ''' Nothing.
        ''' </summary>
        Private Sub TranslateAssistantSheetNode(parentNode As Layout.Default.Documents.LayoutTree.IDefaultLayoutTreeNode, searchingType As Type, lexicon As Dictionary(Of String, String), taskInfo As LexiconConversionConfigAssistantTaskInfo, ParamArray args As String())
            For Each node In parentNode.Descendants
                If node.GetType Is searchingType Then
                    taskInfo.Found(searchingType)
                    Dim name = CType(node, Braretix.Shared.Properties.Component).Name.Value
                    ' Arguments accumulate per level. With document Doc1 and menu Setup, the key
                    ' format for the menu receives {"Doc1","Setup"}, and its children receive that
                    ' list plus their own name.
                    Dim paramslist = New List(Of String)(args)
                    paramslist.Add(name)
                    Dim key = String.Format(ConfigurationAssistantHelper.GetFormat(searchingType), paramslist.ToArray)
                    If lexicon.ContainsKey(key) Then
                        If Not String.IsNullOrEmpty(lexicon.Item(key)) Then
                            taskInfo.Changed(searchingType)
                            ' The rename happens after the key and paramslist were built from the
                            ' old name, so child keys still use the untranslated parent names,
                            ' matching what LexiconizeAssistantSheetNode stored.
                            CType(node, Braretix.Shared.Properties.Component).Name.Value = lexicon.Item(key)
                        Else
                            taskInfo.UpdateInfo(
                                "{0}The configuration assistant folder name '{1}' was found in lexicons but the lexicon value is null.",
                                {"---> ", name, ""}, 2,
                                LexiconConversionStatus.Warning)
                        End If
                    Else
                        taskInfo.UpdateInfo(
                            "{0}The configuration assistant folder name '{1}' was not found in lexicons",
                            {"---> ", name, ""}, 2,
                            LexiconConversionStatus.Warning)
                    End If
                    If Not ConfigurationAssistantHelper.GetDescendantType(searchingType) Is Nothing Then
                        TranslateAssistantSheetNode(node, ConfigurationAssistantHelper.GetDescendantType(searchingType), lexicon, taskInfo, paramslist.ToArray)
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Mirror of TranslateAssistantSheetNode. It must build keys with the same format, the same
        ''' argument order and the same recursion, or translations would never be found. Existing
        ''' keys are kept.
        ''' </summary>
        Private Sub LexiconizeAssistantSheetNode(parentNode As Layout.Default.Documents.LayoutTree.IDefaultLayoutTreeNode, searchingType As Type, lexicon As Dictionary(Of String, String), info As LexiconConversionConfigAssistantTaskInfo, ParamArray args As String())
            For Each node In parentNode.Descendants
                If node.GetType Is searchingType Then
                    info.Found(searchingType)
                    Dim name = CType(node, Braretix.Shared.Properties.Component).Name.Value
                    Dim paramslist = New List(Of String)(args)
                    paramslist.Add(name)
                    If Not lexicon.ContainsKey(String.Format(ConfigurationAssistantHelper.GetFormat(searchingType), paramslist.ToArray)) Then
                        lexicon(String.Format(ConfigurationAssistantHelper.GetFormat(searchingType), paramslist.ToArray)) = name
                        info.Changed(searchingType)
                    End If
                    info.UpdateInfo("{0}Lexicons from '{1}' were created.",
                    {"---> ", String.Format(ConfigurationAssistantHelper.GetFormat(searchingType), paramslist.ToArray), ""}, 2)
                    If Not ConfigurationAssistantHelper.GetDescendantType(searchingType) Is Nothing Then
                        LexiconizeAssistantSheetNode(node, ConfigurationAssistantHelper.GetDescendantType(searchingType), lexicon, info, paramslist.ToArray)
                    End If

                End If
            Next
        End Sub

        ''' <summary>
        ''' Unlike the creation task, this one always returns its summary, even when no assistant
        ''' menus exist.
        ''' </summary>
        Private Function TranslateGfxAssitantSheets(value As FileInfo, project As ProjectInfo) As List(Of LexiconConversionTaskInfo)
            Dim Result As New List(Of LexiconConversionTaskInfo)
            Dim taskInfo As LexiconConversionTaskInfo = Nothing
            Dim gfx = TryCast(value, ProjectGFXFileInfo)
            If gfx Is Nothing Then
                Return Result
            End If
            Try
                gfx.OpenOnProjectMode()

                taskInfo = New LexiconConversionConfigAssistantTaskInfo(gfx.DisplayName, True, LexiconConversionStatus.None)

                For Each Doc In gfx.Project.Documents
                    Dim gfxdoc = TryCast(Doc, Layout.Default.Documents.DefaultLayoutDocument)
                    If Not gfxdoc Is Nothing Then
                        For Each node In gfxdoc.LayoutTree.ChildNodes
                            TranslateAssistantSheetNode(node, GetType(Layout.Default.Documents.LayoutTree.DefaultLayoutExplorerBarItemsNode), project.LexiconFileInfo.Lexicon, taskInfo, gfxdoc.Name)
                        Next
                    End If
                Next
                Result.Add(taskInfo)
                gfx.TaskSummaryInfos.Add(taskInfo)
            Catch ex As Exception
                Result.Add(OnSendMessage(gfx, gfx.Description, String.Format(String.Format("Translating lexicons for configuration assistant error: {0}", ex.Message)), LexiconConversionStatus.Error))
            End Try
            Return Result
        End Function

        ''' <summary>
        ''' Applies translate to each folder and recurses only into folders. Children of non-folder
        ''' nodes are not visited, and a Nothing collection, as when the tree resource is missing,
        ''' does nothing.
        ''' </summary>
        Private Sub ConvertTreeFolderNames(gfx As ProjectGFXFileInfo, nodes As ITreeNodeCollection(Of ILogicalTreeNode), lexicon As Dictionary(Of String, String), taskInfo As LexiconConversionTaskGroupInfo, translate As Func(Of ProjectGFXFileInfo, LogicalTreeFolder, Dictionary(Of String, String), LexiconConversionTaskInfo, Boolean))
            If Not nodes Is Nothing Then
                For Each node In nodes
                    Dim folder = TryCast(node, LogicalTreeFolder)
                    If Not folder Is Nothing Then
                        translate(gfx, folder, lexicon, taskInfo)
                        ConvertTreeFolderNames(gfx, node.ChildNodes, lexicon, taskInfo, translate)
                    End If
                Next
            End If
        End Sub


        ''' <summary>
        ''' Looks up the folder by its current name. Each successful rename is counted once in
        ''' ItemsChanged, and missing or empty entries are reported by TranslateProperty.
        ''' </summary>
        Private Function TranslateTreeFolderName(gfx As ProjectGFXFileInfo, folder As LogicalTreeFolder, lexicon As Dictionary(Of String, String), taskInfo As LexiconConversionTaskGroupInfo) As Boolean
            taskInfo.ItemsFound += 1
            Dim lexiconized = TranslateProperty(folder.Name, lexicon,
                                    String.Format(EnvysionTreeFolderKeyFormat, folder.Name.Value),
                                    "ECLYPSE Designer data tree folder's name", folder.Name.Value, "", taskInfo, True)
            If lexiconized Then
                taskInfo.ItemsChanged += 1
                Return True
            End If
            Return False
        End Function


        ''' <summary>
        ''' Always returns True. ItemsChanged only counts folder names that were not already in the
        ''' dictionary.
        ''' </summary>
        Private Function LexiconizeTreeFolderName(gfx As ProjectGFXFileInfo, folder As LogicalTreeFolder, lexicon As Dictionary(Of String, String), taskInfo As LexiconConversionTaskGroupInfo) As Boolean
            taskInfo.ItemsFound += 1
            If Not lexicon.ContainsKey(String.Format(EnvysionTreeFolderKeyFormat, folder.Name.Value)) Then
                lexicon(String.Format(EnvysionTreeFolderKeyFormat, folder.Name.Value)) = folder.Name.Value
                taskInfo.ItemsChanged += 1
            End If
            taskInfo.UpdateInfo("{2}lexicon from ECLYPSE Designer data tree folder '{0}'{1} was created.",
                                                {folder.Name.Value, CustomLexiconFormat, "---> "}, 1)

            Return True
        End Function


        ''' <summary>
        ''' Prefers the DescriptionAttribute text declared on the type itself, ignoring inherited
        ''' ones, and falls back to the type name. It then strips each given string, so with " " a
        ''' description of "Analog Value" becomes "AnalogValue".
        ''' </summary>
        Private Function GetDisplayNameFromAttribute(value As Type, ParamArray removingChars As String()) As String
            Dim displayName As String = value.Name
            Dim da As System.ComponentModel.DescriptionAttribute = Attribute.GetCustomAttribute(value, GetType(System.ComponentModel.DescriptionAttribute), False)
            If Not da Is Nothing Then
                displayName = da.Description
            End If
            For Each rc In removingChars
                displayName = displayName.Replace(rc, "")
            Next
            Return displayName
        End Function

        Private Function LexiconizeGfxResources(value As FileInfo, project As ProjectInfo) As List(Of LexiconConversionTaskInfo)
            Dim gfx = TryCast(value, ProjectGFXFileInfo)
            If gfx Is Nothing Then
                Return New List(Of LexiconConversionTaskInfo)
            End If
            gfx.OpenOnProjectMode()

            Return LexiconizeResources(gfx.Project.ResourceManager.UsedResources.ToArray, project, gfx)
        End Function

        Private Function LexiconizeSnippetResources(value As FileInfo, project As ProjectInfo) As List(Of LexiconConversionTaskInfo)
            Dim snippet = TryCast(value, SnippetFileInfo)
            If snippet Is Nothing Then
                Return New List(Of LexiconConversionTaskInfo)
            End If

            Return LexiconizeResources(snippet.Resources.ToArray, project, snippet)
        End Function

        ''' <summary>
        ''' Stores a name key only when it is new but overwrites the description key every time, so
        ''' the last resource seen with a given type and name supplies the description. Excluded
        ''' resource types are not filtered here.
        ''' </summary>
        Private Function LexiconizeResources(resources As Model.Configuration.ResourceUsageInfo(), project As ProjectInfo, file As FileInfo) As List(Of LexiconConversionTaskInfo)
            Dim Result As New List(Of LexiconConversionTaskInfo)
            Try
                Dim taskInfo As New LexiconConversionTaskGroupInfo(file.Description, "Total resource name lexicons created: {1} on {0}.", LexiconConversionStatus.None)
                For Each resource In resources
                    Dim displayname As String = GetDisplayNameFromAttribute(resource.GetType, " ")
                    If Not project.LexiconFileInfo.Lexicon.ContainsKey(String.Format(ResourceNameKeyFormat, displayname, resource.Name)) Then
                        project.LexiconFileInfo.Lexicon(String.Format(ResourceNameKeyFormat, displayname, resource.Name)) = resource.Name
                        taskInfo.ItemsChanged += 1
                    End If
                    taskInfo.UpdateInfo("{2}lexicon from resource's name '{0}'{1} was created.",
                                                {resource.Name, CustomLexiconFormat, "---> "}, 1)
                    taskInfo.ItemsFound += 1
                    project.LexiconFileInfo.Lexicon(String.Format(ResourceDescriptionKeyFormat, displayname, resource.Name)) = resource.Description
                Next
                Result.Add(taskInfo)
                file.TaskSummaryInfos.Add(taskInfo)
            Catch ex As Exception
                Result.Add(OnSendMessage(file, file.Description, String.Format(String.Format("Creating resource name lexicons error: {0}", ex.Message)), LexiconConversionStatus.Error))
            End Try
            Return Result
        End Function

        Private Function LexiconizeGfxDataTree(value As FileInfo, project As ProjectInfo) As List(Of LexiconConversionTaskInfo)
            Dim Result As New List(Of LexiconConversionTaskInfo)
            Dim taskInfo As LexiconConversionTaskInfo

            Dim gfx = TryCast(value, ProjectGFXFileInfo)
            If gfx Is Nothing Then
                Return Result
            End If
            Try
                taskInfo = New LexiconConversionTaskGroupInfo(gfx.Description, "Total ECLYPSE Designer data tree lexicons created: {1} on {0}.", LexiconConversionStatus.None)

                ' The null-conditional chain turns a missing tree resource, tree or root into
                ' Nothing, which ConvertTreeFolderNames treats as nothing to do.
                Dim treeResource As LogicalTreeResource = gfx.Project.ResourceManager.GetResourceInfo(GetType(LogicalTreeResource), 0, True)
                ConvertTreeFolderNames(gfx, treeResource?.Tree?.Value?.ChildNodes, project.LexiconFileInfo.Lexicon, taskInfo, AddressOf LexiconizeTreeFolderName)
                Result.Add(taskInfo)
                gfx.TaskSummaryInfos.Add(taskInfo)
            Catch ex As Exception
                Result.Add(OnSendMessage(gfx, gfx.Description, String.Format("Creating ECLYPSE Designer data tree lexicons error: {0}", ex.Message), LexiconConversionStatus.Error))
            End Try
            Return Result
        End Function

        Private Function TranslateGfxResources(value As FileInfo, project As ProjectInfo) As List(Of LexiconConversionTaskInfo)
            Dim gfx = TryCast(value, ProjectGFXFileInfo)
            If gfx Is Nothing Then
                Return New List(Of LexiconConversionTaskInfo)
            End If
            gfx.OpenOnProjectMode()

            Return TranslateResources(gfx.Project.ResourceManager.UsedResources.ToArray, gfx, project)
        End Function

        Private Function TranslateSnippetResources(value As FileInfo, project As ProjectInfo) As List(Of LexiconConversionTaskInfo)
            Dim snippet = TryCast(value, SnippetFileInfo)
            If snippet Is Nothing Then
                Return New List(Of LexiconConversionTaskInfo)
            End If

            Return TranslateResources(snippet.Resources.ToArray, snippet, project)
        End Function


        ''' <summary>
        ''' Builds both keys for every non-excluded resource before changing anything, because the
        ''' keys depend on resource.Name. The names are only changed afterwards. Descriptions are
        ''' translated silently, while missing or empty names are reported as warnings.
        ''' </summary>
        Private Function TranslateResources(resources As Model.Configuration.ResourceUsageInfo(), file As FileInfo, project As ProjectInfo) As List(Of LexiconConversionTaskInfo)
            Dim Result As New List(Of LexiconConversionTaskInfo)
            Dim resourcesToChange As New Dictionary(Of Model.Configuration.ResourceUsageInfo, KeyValuePair(Of String, String))
            Dim taskInfo As LexiconConversionTaskGroupInfo = Nothing

            Dim Lexicon As Dictionary(Of String, String) = project.LexiconFileInfo.Lexicon
            Try
                taskInfo = New LexiconConversionTaskGroupInfo(file.Description, "Total resource name lexicons translated: {1} on {0}.", LexiconConversionStatus.None, LexiconConversionStatus.Warning)
                resourcesToChange.Clear()
                ' Resource types are excluded by their full type name as listed in
                ' ExcludedResourceTypes.
                For Each resource In resources
                    'Si la ressource est exclu du traitement, on ne fait pas la gestion de la ressource.
                    If Not project.ExcludedResourceTypes.Contains(resource.GetType.FullName) Then
                        Dim displayname As String = GetDisplayNameFromAttribute(resource.GetType, " ")
                        resourcesToChange(resource) = New KeyValuePair(Of String, String)(String.Format(ResourceDescriptionKeyFormat, displayname, resource.Name), String.Format(ResourceNameKeyFormat, displayname, resource.Name))
                    End If
                Next
                For Each kvp In resourcesToChange
                    ' Value.Key holds the description key and Value.Value the name key, in the
                    ' order built above.
                    If Lexicon.ContainsKey(kvp.Value.Key) Then
                        If Not String.IsNullOrEmpty(Lexicon(kvp.Value.Key)) Then
                            kvp.Key.Description = Lexicon(kvp.Value.Key)
                        End If
                    End If
                    If Lexicon.ContainsKey(kvp.Value.Value) Then
                        If Not String.IsNullOrEmpty(Lexicon(kvp.Value.Value)) Then
                            kvp.Key.Name = Lexicon(kvp.Value.Value)
                            taskInfo.ItemsChanged += 1
                        Else
                            taskInfo.UpdateInfo(
                                                   "{2}The resource's name '{0}'{1} was found in lexicons but the lexicon value is null.",
                                                   {kvp.Value.Value, CustomLexiconFormat, "---> "}, 1,
                                                   LexiconConversionStatus.Warning)
                        End If
                    Else
                        taskInfo.UpdateInfo(
                            "{2}The resource's name '{0}'{1} was not found in lexicons",
                            {kvp.Value.Value, CustomLexiconFormat, "---> "}, 1, LexiconConversionStatus.Warning)
                    End If
                    taskInfo.ItemsFound += 1
                Next
                Result.Add(taskInfo)
                file.TaskSummaryInfos.Add(taskInfo)
            Catch ex As Exception
                Result.Add(OnSendMessage(file, file.Description, String.Format(String.Format("Translating lexicons for resources: {0}", ex.Message)), LexiconConversionStatus.Error))
            End Try
            Return Result
        End Function

        ''' <summary>
        ''' Same walk as the data tree creation task, using TranslateTreeFolderName in place of
        ''' LexiconizeTreeFolderName.
        ''' </summary>
        Private Function TranslateGfxDataTree(value As FileInfo, project As ProjectInfo) As List(Of LexiconConversionTaskInfo)
            Dim Result As New List(Of LexiconConversionTaskInfo)
            Dim resourcesToChange As New Dictionary(Of Model.Configuration.ResourceUsageInfo, KeyValuePair(Of String, String))
            Dim taskInfo As LexiconConversionTaskGroupInfo = Nothing

            Dim gfx = TryCast(value, ProjectGFXFileInfo)

            If gfx Is Nothing Then
                Return Result
            End If

            Try
                taskInfo = New LexiconConversionTaskGroupInfo(gfx.Description, "Total ECLYPSE Designer data tree folder lexicons translated: {1} on {0}.", LexiconConversionStatus.None, LexiconConversionStatus.Warning)
                Dim treeResource As LogicalTreeResource = gfx.Project.ResourceManager.GetResourceInfo(GetType(LogicalTreeResource), 0, True)
                ConvertTreeFolderNames(gfx, treeResource?.Tree?.Value?.ChildNodes, project.LexiconFileInfo.Lexicon, taskInfo, AddressOf TranslateTreeFolderName)
                Result.Add(taskInfo)
                gfx.TaskSummaryInfos.Add(taskInfo)
            Catch ex As Exception
                Result.Add(OnSendMessage(gfx, gfx.Description, String.Format("Translating ECLYPSE Designer data tree folder lexicons error: {0}", ex.Message), LexiconConversionStatus.Error))
            End Try
            Return Result
        End Function

        ''' <summary>
        ''' Records each favorite group's name under FavoriteGroupKeyFormat and keeps existing
        ''' entries.
        ''' </summary>
        Private Function LexiconizeFavoriteGroupNames(value As FileInfo, project As ProjectInfo) As List(Of LexiconConversionTaskInfo)
            Dim Result As New List(Of LexiconConversionTaskInfo)
            Dim gfx = TryCast(value, ProjectGFXFileInfo)
            If gfx Is Nothing Then
                Return Result
            End If
            Try
                gfx.OpenOnProjectMode()
                Dim taskInfo = New LexiconConversionTaskGroupInfo(gfx.Description, "Total favorite group lexicons created: {1} on {0}.", LexiconConversionStatus.None)

                For Each grp In gfx.Project.ResourceManager.Favorites.Groups
                    If Not project.LexiconFileInfo.Lexicon.ContainsKey(String.Format(FavoriteGroupKeyFormat, grp.Name.Value)) Then
                        project.LexiconFileInfo.Lexicon(String.Format(FavoriteGroupKeyFormat, grp.Name.Value)) = grp.Name.Value
                        taskInfo.ItemsChanged += 1
                    End If
                    taskInfo.ItemsFound += 1
                    taskInfo.UpdateInfo("{2}lexicon from favorite group '{0}'{1} was created.",
                                                {grp.Name.Value, CustomLexiconFormat, "---> "}, 1)
                Next

                Result.Add(taskInfo)
                gfx.TaskSummaryInfos.Add(taskInfo)
            Catch ex As Exception
                Result.Add(OnSendMessage(gfx, gfx.Description, String.Format(String.Format("Creating favorite group lexicons error: {0}", ex.Message)), LexiconConversionStatus.Error))
            End Try
            Return Result
        End Function

        ''' <summary>
        ''' Uses TranslateProperty with displayNumber False, so the warning layout passed to
        ''' UpdateInfo differs from the data tree folder one.
        ''' </summary>
        Private Function TranslateFavoriteGroupNames(value As FileInfo, project As ProjectInfo) As List(Of LexiconConversionTaskInfo)
            Dim Result As New List(Of LexiconConversionTaskInfo)
            Dim gfx = TryCast(value, ProjectGFXFileInfo)
            If gfx Is Nothing Then
                Return Result
            End If
            Try
                gfx.OpenOnProjectMode()
                Dim taskInfo = New LexiconConversionTaskGroupInfo(gfx.Description, "Total favorite group lexicons translated: {1} on {0}.", LexiconConversionStatus.None, LexiconConversionStatus.Warning)

                For Each grp In gfx.Project.ResourceManager.Favorites.Groups
                    If TranslateProperty(grp.Name, project.LexiconFileInfo.Lexicon, String.Format(FavoriteGroupKeyFormat, grp.Name.Value), "favorite group's name", grp.Name.Value, "", taskInfo, False) Then
                        taskInfo.ItemsChanged += 1
                    End If
                    taskInfo.ItemsFound += 1
                Next

                Result.Add(taskInfo)
                gfx.TaskSummaryInfos.Add(taskInfo)
            Catch ex As Exception
                Result.Add(OnSendMessage(gfx, gfx.Description, String.Format(String.Format("Translating favorite groups lexicons error: {0}", ex.Message)), LexiconConversionStatus.Error))
            End Try
            Return Result
        End Function

        ''' <summary>
        ''' Covers only SimpleVariable. It records the display name and description for every
        ''' variable, the value for string variables, and every enumeration member for enum
        ''' variables, all keyed by full name. Existing keys are kept.
        ''' </summary>
        Private Function LexiconizeVariables(value As FileInfo, project As ProjectInfo) As List(Of LexiconConversionTaskInfo)
            Dim Result As New List(Of LexiconConversionTaskInfo)
            Dim Lexicon As Dictionary(Of String, String) = project.LexiconFileInfo.Lexicon
            Dim gfx = TryCast(value, ProjectGFXFileInfo)
            If gfx Is Nothing Then
                Return Result
            End If
            Try
                gfx.OpenOnProjectMode()
                Dim taskInfo = New LexiconConversionVariableTaskInfo(gfx.DisplayName, False, LexiconConversionStatus.None)
                For Each v In gfx.Project.VariableManager.GetVariables(Of Model.Configuration.Variables.SimpleVariable)()
                    If Not Lexicon.ContainsKey(String.Format(VariableKeyDisplayFormat, v.FullName.Value)) Then
                        Lexicon(String.Format(VariableKeyDisplayFormat, v.FullName.Value)) = v.DisplayName.Value
                        taskInfo.DisplayNameChanged += 1
                    End If
                    taskInfo.UpdateInfo("{2}lexicon from variable '{0}'{1} display name was created.",
                                                {v.FullName.Value, CustomLexiconFormat, "---> "}, 1)
                    taskInfo.VariablesFound += 1
                    ' The extra v.Name.Value argument is ignored by the one-placeholder format, so
                    ' the stored key matches the key that was tested.
                    If Not Lexicon.ContainsKey(String.Format(VariableKeyDescriptionFormat, v.FullName.Value)) Then
                        Lexicon(String.Format(VariableKeyDescriptionFormat, v.FullName.Value, v.Name.Value)) = v.Description.Value
                        taskInfo.DescriptionChanged += 1
                    End If
                    Select Case v.SimpleValueType.Value

                        Case Model.Configuration.Variables.SimpleVariableType.String
                            If Not Lexicon.ContainsKey(String.Format(VariableKeyStringValueFormat, v.FullName.Value)) Then
                                ' A string variable with no value is stored as an empty string,
                                ' which TranslateVariables later treats as untranslated.
                                Lexicon(String.Format(VariableKeyStringValueFormat, v.FullName.Value)) = If(v.Value.Value Is Nothing, String.Empty, v.Value.Value.ToString)
                                taskInfo.StringValueChanged += 1
                            End If
                            taskInfo.UpdateInfo("{2}lexicon from variable '{0}'{1} string value {3} was created.",
                                                {v.FullName.Value, CustomLexiconFormat, "---> ", If(v.Value.Value Is Nothing, String.Empty, v.Value.Value.ToString)}, 1)
                            taskInfo.StringValueFound += 1

                        Case Model.Configuration.Variables.SimpleVariableType.[Enum]

                            taskInfo.EnumFound += 1
                            Dim index As Integer = 1
                            ' Members are numbered 1, 2, 3 by position, matching the numbering
                            ' TranslateVariables uses for the same variable.
                            For Each m In v.EnumMembers.Value
                                If Not Lexicon.ContainsKey(String.Format(VariableKeyEnumMemberFormat, v.FullName.Value, index)) Then
                                    Lexicon(String.Format(VariableKeyEnumMemberFormat, v.FullName.Value, index)) = m.Name.Value
                                    taskInfo.EnumMemberChanged += 1
                                End If
                                index += 1
                                taskInfo.EnumMemberFound += 1
                                taskInfo.UpdateInfo("{2}lexicon from variable '{0}'{1} enumeration members were created.",
                                                {v.FullName.Value, CustomLexiconFormat, "---> ", If(v.Value.Value Is Nothing, String.Empty, v.Value.Value.ToString)}, 1)
                            Next

                    End Select
                Next
                Result.Add(taskInfo)
                gfx.TaskSummaryInfos.Add(taskInfo)
            Catch ex As Exception
                Result.Add(OnSendMessage(gfx, gfx.Description, String.Format(String.Format("Creating variable lexicon error: {0}", ex.Message)), LexiconConversionStatus.Error))
            End Try
            Return Result
        End Function

        ''' <summary>
        ''' Applies display name, description, string value and enum member translations through
        ''' TranslateProperty, using the same keys that LexiconizeVariables built. Each counter pair
        ''' records both the items found and the items changed.
        ''' </summary>
        Private Function TranslateVariables(value As FileInfo, project As ProjectInfo) As List(Of LexiconConversionTaskInfo)
            Dim Result As New List(Of LexiconConversionTaskInfo)
            Dim taskInfo As LexiconConversionVariableTaskInfo = Nothing
            Dim Lexicon As Dictionary(Of String, String) = project.LexiconFileInfo.Lexicon
            Dim gfx = TryCast(value, ProjectGFXFileInfo)
            If gfx Is Nothing Then
                Return Result
            End If
            Try
                gfx.OpenOnProjectMode()
                taskInfo = New LexiconConversionVariableTaskInfo(gfx.DisplayName, True, LexiconConversionStatus.None)
                For Each v In gfx.Project.VariableManager.GetVariables(Of Model.Configuration.Variables.SimpleVariable)()
                    ' All keys are built from the full name read at the start, so changing the
                    ' display name does not affect the later lookups.
                    Dim VariableName = v.FullName.Value
                    If TranslateProperty(v.DisplayName, Lexicon,
                                      String.Format(VariableKeyDisplayFormat, VariableName),
                                      "variable", VariableName, "display name", taskInfo, False) Then
                        taskInfo.DisplayNameChanged += 1
                    End If
                    taskInfo.VariablesFound += 1
                    If TranslateProperty(v.Description, Lexicon,
                                         String.Format(VariableKeyDescriptionFormat, VariableName),
                                         "variable", VariableName, "description", taskInfo, False) Then
                        taskInfo.DescriptionChanged += 1
                    End If
                    taskInfo.DescriptionFound += 1

                    Select Case v.SimpleValueType.Value

                        Case Model.Configuration.Variables.SimpleVariableType.String
                            If TranslateProperty(v.Value, Lexicon, String.Format(VariableKeyStringValueFormat, VariableName), "variable", VariableName, "value string", taskInfo, False) Then
                                taskInfo.StringValueChanged += 1
                            End If
                            taskInfo.StringValueFound += 1

                        Case Model.Configuration.Variables.SimpleVariableType.[Enum]
                            taskInfo.EnumFound += 1
                            Dim index As Integer = 1
                            For Each m In v.EnumMembers.Value
                                If TranslateProperty(m.Name, Lexicon,
                                                     String.Format(VariableKeyEnumMemberFormat, VariableName, index),
                                                     "variable", VariableName, String.Format("enumeration member '{0}'", index), taskInfo, False) Then
                                    taskInfo.EnumMemberChanged += 1
                                End If
                                taskInfo.EnumMemberFound += 1
                                index += 1
                            Next
                    End Select
                Next
                Result.Add(taskInfo)
                gfx.TaskSummaryInfos.Add(taskInfo)
            Catch ex As Exception
                Result.Add(OnSendMessage(gfx, gfx.Description, String.Format(String.Format("Translating variable lexicons error: {0}", ex.Message)), LexiconConversionStatus.Error))
            End Try
            Return Result
        End Function

        ''' <summary>
        ''' Sets the property only when the key has a non-empty value. With the not-found array, the
        ''' template reads "---&gt; The variable 'Ahu.Temp' display name was not found in
        ''' lexicons.". Returns True only when a value was written.
        ''' </summary>
        Private Function TranslateProperty(prop As Braretix.Shared.Properties.ObjectProperty, lexicon As Dictionary(Of String, String), key As String, itemType As String, itemvalue As String, itemDesc As String, taskInfo As LexiconConversionTaskGroupInfo, displayNumber As Boolean) As Boolean
            Dim messageFound = "{0}The {1} '{2}'{3} {4} was{5} found in lexicons{6}"
            Dim messageNotFound = {"---> ", itemType, itemvalue, "", itemDesc, " not", ".", ""}
            Dim messageFoundButNull = {"---> ", itemType, itemvalue, "", itemDesc, "", " but the lexicon value Is null.", ""}
            ' displayNumber chooses the identifier passed to UpdateInfo, 3 for data tree folders
            ' and 7 for the other callers.
            Dim msgid As Integer = If(displayNumber, 3, 7)
            If lexicon.ContainsKey(key) Then
                If Not String.IsNullOrEmpty(lexicon(key)) Then
                    prop.FastSetValue(lexicon(key))
                    Return True
                Else
                    ' An empty value under a description key is reported with the None status, so
                    ' an untranslated description does not raise a warning.
                    taskInfo.UpdateInfo(messageFound, messageFoundButNull, msgid, If(IsDescriptionKey(key), LexiconConversionStatus.None, LexiconConversionStatus.Warning))
                End If
            Else
                taskInfo.UpdateInfo(messageFound, messageNotFound, msgid, LexiconConversionStatus.Warning)
            End If
            Return False
        End Function

        ''' <summary>
        ''' Matches the suffix shared by ResourceDescriptionKeyFormat and
        ''' VariableKeyDescriptionFormat.
        ''' </summary>
        Private Function IsDescriptionKey(value As String) As Boolean
            Return value.EndsWith(".Description")
        End Function

        ''' <summary>
        ''' Reopens the gfx file in text mode and replaces the $[...]$ markers in each XML part. It
        ''' runs after the model-based tasks in the gfx group.
        ''' </summary>
        Private Function TranslateManualCustomText(value As FileInfo, project As ProjectInfo) As List(Of LexiconConversionTaskInfo)
            Dim Result As New List(Of LexiconConversionTaskInfo)
            Dim taskInfo As LexiconConversionTaskGroupInfo = Nothing
            Dim gfx = TryCast(value, ProjectGFXFileInfo)
            If gfx Is Nothing Then
                Return Result
            End If
            Try
                taskInfo = New LexiconConversionTaskGroupInfo(gfx.Description, "Total custom lexicons translated:  {1} on {0}.", LexiconConversionStatus.None, LexiconConversionStatus.Warning)
                gfx.OpenOnTextMode()
                For Each xml As FileInfo In gfx.Xmls
                    Dim translatedText = String.Empty
                    ' ItemsChanged accumulates on the shared taskInfo, so once one XML part has
                    ' changed, later parts also report True. When nothing in them matched,
                    ' translatedText equals their original text and the assignment leaves them as
                    ' they were.
                    If Me.TryTranslateManualInputs(xml.Value, project.LexiconFileInfo.Lexicon, taskInfo, translatedText) Then
                        xml.Value = translatedText
                        gfx.Infos.Add(taskInfo)
                    End If
                Next
                Result.Add(taskInfo)
                gfx.TaskSummaryInfos.Add(taskInfo)
            Catch ex As Exception
                Result.Add(OnSendMessage(gfx, gfx.Description, String.Format(String.Format("Translating custom lexicons error: {0}", ex.Message)), LexiconConversionStatus.Error))
            End Try
            Return Result
        End Function

        ''' <summary>
        ''' Collects every $[...]$ marker from the XML parts of the gfx file into the dictionary,
        ''' using the marker's GetLexiconKey text as the key.
        ''' </summary>
        Private Function LexiconizeManualCustomText(value As FileInfo, project As ProjectInfo) As List(Of LexiconConversionTaskInfo)
            Dim Result As New List(Of LexiconConversionTaskInfo)
            Dim taskInfo As LexiconConversionTaskGroupInfo = Nothing

            Dim gfx = TryCast(value, ProjectGFXFileInfo)
            If gfx Is Nothing Then
                Return Result
            End If
            Try
                taskInfo = New LexiconConversionTaskGroupInfo(gfx.Description, "Total custom lexicons created: {1} on {0}.", LexiconConversionStatus.None, LexiconConversionStatus.Warning)
                gfx.OpenOnTextMode()
                For Each xml As FileInfo In gfx.Xmls
                    LexiconizeManualInputs(xml.Value, project.LexiconFileInfo.Lexicon, taskInfo)
                Next
                Result.Add(taskInfo)
                gfx.TaskSummaryInfos.Add(taskInfo)
            Catch ex As Exception
                Result.Add(OnSendMessage(gfx, gfx.Description, String.Format(String.Format("Creating custom lexicons error: {0}", ex.Message)), LexiconConversionStatus.Step))
            End Try
            Return Result
        End Function


        ''' <summary>
        ''' Starts from the input and replaces every occurrence of each marker's key text with its
        ''' translation. It returns True when the shared ItemsChanged counter is above zero.
        ''' </summary>
        Private Function TryTranslateManualInputs(xml As String, lexicon As Dictionary(Of String, String), taskInfo As LexiconConversionTaskGroupInfo, ByRef result As String) As Boolean
            Dim key = "LexiconizedText"
            result = xml
            ' Regex.Matches only yields successful matches. The named group is optional, so an
            ' empty marker such as $[]$ gives an empty value, which takes the not-found branch.
            For Each match As Match In Regex.Matches(xml, GetManualInputKeyPattern(key))
                Dim value = If(match.Success, match.Groups(key).Value, String.Empty)
                Dim namekey = String.Format(CustomLexiconFormat, Encoding.Gfx.GetLexiconKey(value))
                If Not String.IsNullOrEmpty(value) AndAlso lexicon.ContainsKey(namekey) Then
                    If Not String.IsNullOrEmpty(lexicon.Item(namekey)) Then
                        ' String.Replace changes every occurrence at once, so a marker repeated in
                        ' the text is fully replaced at its first match. Later matches of it still
                        ' increment the count.
                        result = result.Replace(Encoding.Gfx.GetLexiconKey(value), lexicon.Item(namekey))
                        taskInfo.ItemsChanged += 1
                    Else
                        taskInfo.UpdateInfo("{0}The custom lexicon '{1}' was found in lexicons but the lexicon value is  null.",
                                                        {"---> ", Encoding.Gfx.GetLexiconKey(value), ""}, 2, LexiconConversionStatus.Warning)
                    End If
                Else
                    taskInfo.UpdateInfo("{0}The custom lexicon '{1}' was not found in lexicons",
                                                    {"---> ", Encoding.Gfx.GetLexiconKey(value), ""}, 2,
                                                    LexiconConversionStatus.Warning)
                End If
                taskInfo.ItemsFound += 1
            Next
            Return taskInfo.ItemsChanged > 0
        End Function

        ''' <summary>
        ''' Unlike the other creation methods, this overwrites an existing entry with the marker
        ''' text and counts every non-empty marker, repeats included. It always returns True.
        ''' </summary>
        Private Function LexiconizeManualInputs(xml As String, lexicon As Dictionary(Of String, String), taskInfo As LexiconConversionTaskGroupInfo) As Boolean
            Dim result As New List(Of String)
            Dim key = "LexiconizedText"

            For Each match As Match In Regex.Matches(xml, GetManualInputKeyPattern(key))
                Dim value = If(match.Success, match.Groups(key).Value, String.Empty)
                Dim namekey = String.Format(CustomLexiconFormat, Encoding.Gfx.GetLexiconKey(value))
                If Not String.IsNullOrEmpty(value) Then
                    lexicon(namekey) = value
                    result.Add(value)
                    taskInfo.ItemsChanged += 1
                End If

                taskInfo.UpdateInfo("{0}The custom lexicon '{1}' was created",
                                    {"---> ", Encoding.Gfx.GetLexiconKey(value), ""}, 2)
                taskInfo.ItemsFound += 1
            Next
            Return True
        End Function

        ''' <summary>
        ''' Each character of "$[" and "]$" is prefixed with a backslash, giving the pattern
        ''' \s*(\$\[)(?&lt;key&gt;.+?)?(\]\$). On the text $[Hello]$ the key group captures Hello,
        ''' and the lazy quantifier stops at the first closing "]$".
        ''' </summary>
        Private Function GetManualInputKeyPattern(key As String) As String
            Return String.Format(String.Format("\s*({0})(?<{1}>.+?)?({2})", System.Text.RegularExpressions.Regex.Replace("$[", ".{1}", "\$0"), key, Regex.Replace("]$", ".{1}", "\$0")))
        End Function

#Region "Properties"
        ''' <summary>
        ''' These four functions each test one flag of ConversionTasks, so several modes can be
        ''' active in the same run.
        ''' </summary>
        Public Function IsCreateExcelFile() As Boolean
            Return (Me.ConversionTasks And LexiconConversionTasks.CreateExcelFile) > 0
        End Function
        Public Function IsTranslateGFXProject() As Boolean
            Return (Me.ConversionTasks And LexiconConversionTasks.TranslateGFXProject) > 0
        End Function
        Public Function IsTranslateDG5Project() As Boolean
            Return (Me.ConversionTasks And LexiconConversionTasks.TranslateDG5Project) > 0
        End Function
        Public Function IsTranslateSnippetFile() As Boolean
            Return (Me.ConversionTasks And LexiconConversionTasks.TranslateSnippetFile) > 0
        End Function

        ''' <summary>
        ''' ORs every task's ExecutionResult with every file's TaskStatus, so a single warning or
        ''' error anywhere shows in the overall result.
        ''' </summary>
        Public Function GetTaskStatus() As LexiconConversionStatus
            Dim Result As LexiconConversionStatus = LexiconConversionStatus.None
            For Each taskgroup In Me.TaskGroups
                For Each task In taskgroup.Tasks
                    Result = Result Or task.ExecutionResult
                Next
                For Each file In taskgroup.Files
                    Result = Result Or file.TaskStatus
                Next
            Next
            Return Result
        End Function

        ''' <summary>
        ''' Builds a suffix from the Warning and Error flags. Warning alone gives " with warning",
        ''' both flags give " with warning and error", and neither flag returns the given default
        ''' text.
        ''' </summary>
        Public Function GetTextFromStatus(value As LexiconConversionStatus, [default] As String) As String
            Dim warningText = If((value And LexiconConversionStatus.Warning) > 0, " warning", String.Empty)
            Dim errorText = If((value And LexiconConversionStatus.Error) > 0, " error", String.Empty)
            Dim withText = If((value And LexiconConversionStatus.Warning) > 0 OrElse
                (value And LexiconConversionStatus.Error) > 0, " with", "")

            Dim andText = If((value And LexiconConversionStatus.Warning) > 0 AndAlso
                (value And LexiconConversionStatus.Error) > 0, " and", "")

            Dim Result = String.Format("{0}{1}{2}{3}", withText, warningText, andText, errorText)
            If String.IsNullOrEmpty(Result) Then
                Result = [default]
            End If
            Return Result
        End Function

#End Region

#End Region
    End Class
End Namespace
