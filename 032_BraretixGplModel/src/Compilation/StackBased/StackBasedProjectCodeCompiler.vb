Imports Braretix.Gpl.Model.Compilation
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes
Imports System.ComponentModel
Imports NLog

Namespace Compilation.StackBased
    ''' <summary>
    ''' Represents the base class to use for stack based project compilers
    ''' </summary>
    ''' <remarks>This class must be inherited if you want to create your own stack based compilers</remarks>
    Public MustInherit Class StackBasedProjectCodeCompiler
        Inherits StackBasedCodeCompiler
        Implements IProjectCompiler

        ''' <summary>
        ''' Nothing until the first CompileProject call. After that it keeps the last call's
        ''' parameters.
        ''' </summary>
        Private m_Parameters As CompilationParameters = Nothing
        Private m_TreeBuilder As CompilationTreeBuilder
        ''' <summary>
        ''' During a compilation this holds one output per compiled document. MergeDocumentOutputs
        ''' replaces them with a single merged output.
        ''' </summary>
        Private m_Outputs As New List(Of StackBasedOutput)
        Private m_PreBuildTasks As New List(Of BuildTask)
        Private m_PostBuildTasks As New List(Of PostBuildTask)
        ''' <summary>
        ''' This one list instance is reused. It is cleared at the start of every CompileProject, so
        ''' callers holding it see earlier errors disappear.
        ''' </summary>
        Private m_Errors As New List(Of CompilationError)

        ''' <summary>
        ''' Gets the maximum allowed RAM size
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public MustOverride ReadOnly Property MaximumRamSize() As Integer Implements IProjectCompiler.MaximumRamSize

        ''' <summary>
        ''' Gets the maximum allowed code size
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public MustOverride ReadOnly Property MaximumCodeSize() As Integer Implements IProjectCompiler.MaximumCodeSize

        ''' <summary>
        ''' Gets the size of addresses in the target plarfor
        ''' </summary>
        ''' <returns>The size of addresses, in bytes</returns>
        ''' <remarks></remarks>
        Public MustOverride ReadOnly Property AddressSize() As Integer

        ''' <summary>
        ''' Initializes a new instance of the StackBasedProjectCodeCompiler class
        ''' </summary>
        ''' <param name="platform">The platform to use by default for the built in shapes</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal platform As Platform)
            MyBase.New(platform)
        End Sub

        ''' <summary>
        ''' Gets the parameters that have been passed to the last CompileProject call
        ''' </summary>
        ''' <value></value>
        ''' <returns>The list of parameters for the current compilation process, or Nothing if there is no current compilation process</returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Parameters() As CompilationParameters Implements IProjectCompiler.Parameters
            Get
                Return m_Parameters
            End Get
        End Property

        ''' <summary>
        ''' Gets the compilation tree being used. This will fail if it is expected in a place where it doesn't make sense
        ''' </summary>
        ''' <value>A CompilationTreeBuilder object</value>
        ''' <returns>A CompilationTreeBuilder object</returns>
        ''' <remarks></remarks>
        Protected Overrides ReadOnly Property CompilationTree() As CompilationTreeBuilder
            Get
                Return m_TreeBuilder
            End Get
        End Property

        ''' <summary>
        ''' Gets the output being generated for the current compilation process
        ''' </summary>
        ''' <value>A CompilationOutput object, or nothing if there is no current compilation output</value>
        ''' <returns>A CompilationOutput object, or nothing if there is no current compilation output</returns>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property Output() As StackBasedOutput
            Get
                ' Returns the most recently added output. While a document compiles this is that
                ' document's output; after the merge it is the single merged output.
                If m_Outputs.Count = 0 Then Return Nothing
                Return m_Outputs(m_Outputs.Count - 1)
            End Get
        End Property

        Private ReadOnly Property IProjectCompiler_Output() As CompilationOutput Implements IProjectCompiler.Output
            Get
                Return Output
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets a boolean indicating if debug messages must be generated during the compilation process
        ''' </summary>
        ''' <value>True if debug messages wish to be generated, otherwise False (default)</value>
        ''' <returns>True if debug messages wish to be generated, otherwise False (default)</returns>
        ''' <remarks></remarks>
        <Browsable(False)> _
        Public Overrides Property GenerateDebugMessages() As Boolean Implements IProjectCompiler.GenerateDebugMessages
            Get
                Return MyBase.GenerateDebugMessages
            End Get
            Set(ByVal value As Boolean)
                MyBase.GenerateDebugMessages = value
            End Set
        End Property

        ''' <summary>
        ''' Gets the list of Prebuild tasks associated with this compiler
        ''' </summary>
        ''' <value></value>
        ''' <returns>A list of prebuild tasks associated with the compiler</returns>
        ''' <remarks></remarks>
        Public ReadOnly Property PreBuildTasks() As List(Of BuildTask) Implements IProjectCompiler.PreBuildTasks
            Get
                Return m_PreBuildTasks
            End Get
        End Property

        ''' <summary>
        ''' Gets the list of post build tasks associated with the compiler
        ''' </summary>
        ''' <value></value>
        ''' <returns>A list of post build tasks for the compiler</returns>
        ''' <remarks></remarks>
        Public ReadOnly Property PostBuildTasks() As List(Of PostBuildTask) Implements IProjectCompiler.PostBuildTasks
            Get
                Return m_PostBuildTasks
            End Get
        End Property

        ''' <summary>
        ''' Gets the list of errors that were generated during a compilation process
        ''' </summary>
        ''' <value>A List of errors, or nothing if the compiler is currently not compiling</value>
        ''' <returns>A list of errors, or nothing if the compiler is currently not compiling</returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Errors() As List(Of CompilationError)
            Get
                Return m_Errors
            End Get
        End Property

        Public Overridable Sub CompileProject(ByVal project As Project) Implements IProjectCompiler.CompileProject
            ' Nothing is replaced with default CompilationParameters by the overload.
            CompileProject(project, Nothing)
        End Sub

        ''' <summary>
        ''' Compiles the given project
        ''' </summary>
        ''' <param name="project">The project to compile</param>
        ''' <remarks></remarks>
        Public Overridable Sub CompileProject(ByVal project As Project, ByVal parameters As CompilationParameters) Implements IProjectCompiler.CompileProject
            ' A Nothing argument means default parameters, so Parameters is never Nothing once a
            ' compilation has started.
            m_Parameters = If(parameters, New CompilationParameters())

            ' Results of the previous compilation are dropped before anything runs, including
            ' before the pre-build tasks.
            m_Outputs.Clear()
            m_Errors.Clear()

            ' create a temporary document that we will use as a master shell for other documents, since it can't be 
            ' executed on its own anyway. We will copy the shapes of all the drawing documents in the project in here,
            ' just so that we can get serialized value ports from the sub-documents of composite blocks. This document won't
            ' be compiled directly
            Dim masterDocument = New TemporaryDrawingDocument(project)
            ' Only DrawingDocument instances contribute shapes; other document kinds are skipped.
            For Each document As IDocument In project.Documents
                Dim drawingDocument = TryCast(document, DrawingDocument)
                If (drawingDocument IsNot Nothing) Then
                    masterDocument.Shapes.AddRange(drawingDocument.Shapes)
                End If
            Next

            ' If any pre-build task returns False, nothing is compiled. An output is still created
            ' so that Output is not Nothing and carries the errors.
            If (RunPreBuildTasks(project, masterDocument) = False) Then
                ' a prebuild task might need to stop the process entirely, in which case we cannot go any further
                m_Outputs.Add(CreateCompilationOutput(masterDocument))
                Output.Errors.AddRange(m_Errors)
            Else
                Try
                    ' start the real compilation
                    InternalCompileProject(project, masterDocument)

                    ' The result is read before the post-build tasks run, so the logged outcome
                    ' reflects the compilation alone.
                    Dim success As Boolean = Output.CanSendOutputToDevice
                    ' run post build tasks
                    RunPostBuildTasks(project, masterDocument, Output.CanSendOutputToDevice)

                    If (success) Then
                        LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.ProjectCodeCompiler_CompileProject_BuildSucceeded)
                    Else
                        LogManager.GetLogger("PlatformTraceSource").Error(My.Resources.Model_Strings.ProjectCodeCompiler_CompileProject_BuildFailed)
                    End If
                Catch ex As Threading.ThreadAbortException
                    ' do nothing, the user requested to stop the compilation
                Catch ex As Exception
                    ' With False passed in, only post-build tasks whose RunMode is Always run. The
                    ' exception's message becomes a Critical error with no block. This includes
                    ' the ApplicationException thrown by the stack simulation.
                    RunPostBuildTasks(project, masterDocument, False)
                    LogManager.GetLogger("PlatformTraceSource").Error(My.Resources.Model_Strings.ProjectCodeCompiler_CompileProject_BuildFailed)
                    GenerateCompilationError(CType(Nothing, Block), Nothing, ex.Message, ErrorSeverity.Critical)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Method that is called right before the compilation of a project
        ''' </summary>
        ''' <remarks></remarks>
        Protected Overridable Sub OnBeginProjectCompilation()
            ' by default, don't do anything
        End Sub

        ''' <summary>
        ''' Runs the build process on the given project
        ''' </summary>
        ''' <param name="project">The project to compile</param>
        ''' <remarks></remarks>
        Private Sub InternalCompileProject(ByVal project As Project, ByVal masterDocument As IDrawingDocument)
            ' The order matters here. The master document is compiled into its own output first,
            ' the outputs are then merged, and only the merged output gets addresses, a stack
            ' check, code and a summary.
            OnBeginProjectCompilation()

            LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.ProjectCodeCompiler_InternalCompileProject_BuildStarted)

            ' compile the document
            InternalCompileDocument(masterDocument)
            ' merge the outputs of all the documents
            MergeDocumentOutputs()

            OnFinishProjectCompilation()

            ' When the output cannot be sent to the device, all of code generation is skipped. The
            ' output is still finished, size-checked and summarised. Addresses are assigned first
            ' because the intermediate listing prints each instruction's Address.
            If (Output.CanSendOutputToDevice) Then
                ' assign the addresses to all the instructions ( we currently have assigned their indexes )
                AssignAddresses()
                ' verify the resulting stack size
                VerifyStackSize()
                ' generate intermediate code
                If (Platforms.Platform.IsDebugVersion) Then GenerateIntermediateCode()
                ' generate binary code
                GenerateBinaryCode()
                ' notify that the code generation is done
                OnCodeGenerationDone()
            End If

            ' signal the output that it finished its compiling process
            Output.FinishCompilation()

            ' verify that the total code size in the compiler is < than the maximum defined for the platform
            If (Output.CodeSize > MaximumCodeSize) Then
                ' Exceeding the code size limit is reported only as a Warning; nothing is
                ' truncated.
                GenerateCompilationError(CType(Nothing, Block), Nothing, String.Format(My.Resources.Model_Strings.General_CompiledCodeTooLarge, Output.CodeSize, MaximumCodeSize), ErrorSeverity.Warning)
            End If

            ' generate all the compilation summary
            GenerateSummary()
        End Sub

        ''' <summary>
        ''' Method that is called right after the code generation effectively took place. This is either the byte code generation or the text code generation if the plaform is the debug library
        ''' </summary>
        ''' <remarks>This is typically used to retrieve some data by querying the compiler before it gets wiped out (like the maximum number of time a block can be used or something)</remarks>
        Protected Overridable Sub OnCodeGenerationDone()
            ' by default we do nothing
        End Sub

        ''' <summary>
        ''' Called right before the project compilation is about to complete
        ''' </summary>
        ''' <remarks></remarks>
        Protected Overridable Sub OnFinishProjectCompilation()
        End Sub

        ''' <summary>
        ''' Compiles the given document
        ''' </summary>
        ''' <param name="document">The document to compile</param>
        ''' <param name="platform">The platform on which to compile</param>
        ''' <remarks>This method creates a temporary project containing the document and calls CompileProject with that project</remarks>
        Public Sub CompileDocument(ByVal document As IDrawingDocument, ByVal platform As Platform) Implements IProjectCompiler.CompileDocument
            ' The document is wrapped in a temporary project and compiled with default parameters.
            Dim project As New TemporaryProject
            project.Documents.Add(document)
            CompileProject(project)
        End Sub

        ''' <summary>
        ''' Runs the build process for the given document
        ''' </summary>
        ''' <param name="document">The document to compile</param>
        ''' <remarks></remarks>
        Private Sub InternalCompileDocument(ByVal document As IDrawingDocument)
            Dim documentOutput As StackBasedOutput = CreateCompilationOutput(document)

            m_Outputs.Add(documentOutput)
            ' All outputs report into m_Errors, the first directly and later ones through sharing
            ' with the first. With the single call from InternalCompileProject, m_Outputs was just
            ' cleared, so this output is always the first.
            If (m_Outputs.IndexOf(documentOutput) > 0) Then
                ' alternate document, share the validator
                documentOutput.ShareWithOutput(m_Outputs(0))
            Else
                ' first document, use default
                documentOutput.SetErrorList(m_Errors)
            End If

            ' Compiler state is reset before the tree for this document is built, so nothing
            ' carries over from an earlier compilation.
            ResetCompilationState()
            InitializeCompilation()

            ' assign the output to the top level stack
            Stack.Output = Output

            ' create the compilation tree
            m_TreeBuilder = New DocumentTreeBuilder(document, documentOutput)

            ' With no root nodes, a document without shapes has its output removed, which may
            ' leave m_Outputs empty. A document with shapes keeps its output with a single
            ' NoOperation in it.
            If (m_TreeBuilder.RootNodes.Count > 0) Then
                ' compile the tree
                CompileTree()
            Else
                ' no tree is available
                If document.Shapes.Count = 0 Then
                    ' empty document, do not show a warning
                    m_Outputs.Remove(documentOutput)
                Else
                    Dim instruction As Instruction = CreateInstruction(InstructionCode.NoOperation, "Nothing to do in the document")
                    Output.AddCodeInstruction(instruction)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Runs all the Prebuild tasks
        ''' </summary>
        ''' <param name="project">The project being built</param>
        ''' <param name="masterDocument">The master document that will be compiled</param>
        ''' <returns>True if processing should continue, otherwise false</returns>
        ''' <remarks></remarks>
        Protected Overridable Function RunPreBuildTasks(ByVal project As Project, ByVal masterDocument As IDrawingDocument) As Boolean
            LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.ProjectCodeCompiler_RunPreBuildTasks_RunPreTasks)

            Dim keepGoing As Boolean = True
            For Each task As BuildTask In PreBuildTasks
                ' And rather than AndAlso, so every task still runs after one returns False. The
                ' result is False if any task returned False, and True when there are no tasks.
                keepGoing = keepGoing And task.Run(project, Me, masterDocument)
            Next

            Return keepGoing
        End Function

        ''' <summary>
        ''' Runs all the PostBuild tasks
        ''' </summary>
        ''' <param name="project">The project being built</param>
        ''' <param name="masterDocument">The master document that will be compiled</param>
        ''' <param name="compilationSucceeded">A boolean indicating if the compilation succeeded</param>
        ''' <remarks></remarks>
        Protected Overridable Sub RunPostBuildTasks(ByVal project As Project, ByVal masterDocument As IDrawingDocument, ByVal compilationSucceeded As Boolean)
            LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.ProjectCodeCompiler_RunPreBuildTasks_RunPostTasks)

            For Each task As PostBuildTask In m_PostBuildTasks
                ' Always tasks run whatever the outcome; all others run only when
                ' compilationSucceeded is True.
                If (task.RunMode = PostTaskRunMode.Always OrElse compilationSucceeded) Then
                    task.Run(project, Me, masterDocument)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Verifies that the RAM limit has not been reached
        ''' </summary>
        ''' <remarks>Any error is added to the list of errors in the current output</remarks>
        Private Sub VerifyStackSize()
            ' Exceeding the RAM limit is only a Warning. The computed usage is recorded either
            ' way.
            Dim totalElements As Integer = ComputeMaximumElements()
            If totalElements > MaximumRamSize Then
                Dim error_ As New CompilationError
                error_.Severity = ErrorSeverity.Warning
                error_.Message = String.Format(My.Resources.Model_Strings.ProjectCodeCompiler_VerifyStackSize_ErrorMessage, totalElements, MaximumRamSize)
                Output.Errors.Add(error_)
            End If

            ' save the RAM usage
            Output.SetRamUsage(totalElements)
        End Sub

        ''' <summary>
        ''' Computes the maximum number of elements that will be placed in RAM when executing the instruction set
        ''' </summary>
        ''' <returns>The maximum execution stack size</returns>
        ''' <remarks>This functions simulates the execution of the code and determines the maximum deployment of the code execution.
        ''' We basically follow the entire instruction set (init and execution code) here and follow branch instructions until reaching
        ''' a restart instruction . We can then decide what the maximum stack size will be. The method will also stop following after
        ''' a restart instruction has been reached</remarks>
        Private Function ComputeMaximumElements() As Integer
            Dim instruction As Instruction
            Dim instructionIndex As Integer
            Dim index As Integer
            Dim stackCount As Integer
            Dim maxStackCount As Integer
            Dim lowLimit As Integer

            ' The map resolves branch targets to list indexes. An instruction appearing twice in
            ' the list makes Dictionary.Add throw.
            Dim allInstructions As List(Of Instruction) = Output.GetAllInstructions()
            Dim instructionIndexes As New Dictionary(Of Instruction, Integer)
            For index = 0 To allInstructions.Count - 1
                instructionIndexes.Add(allInstructions(index), index)
            Next

            ' Both kinds of branch always jump to their target here, so a conditional branch never
            ' falls through and only one path is walked. The walk ends at a restart instruction or
            ' at the end of the list.
            Do While (instructionIndex < allInstructions.Count)
                ' get the instruction
                instruction = allInstructions(instructionIndex)
                If (instruction.IsRestartInstruction) Then Exit Do
                ' The index equal to InitInstructions.Count is treated as the start of the main
                ' code. If the walk never lands on that index, lowLimit stays 0.
                If (instructionIndex = Output.InitInstructions.Count) Then
                    ' save the low limit stack amount when we enter the main execution block.
                    ' Since the init section only ensures the content of the values that need to be kept
                    ' we can assume that the stack count will be what it will be during full executions of
                    ' the main code block
                    lowLimit = stackCount
                End If
                ' Neither kind of branch updates the maximum. An unconditional branch leaves the
                ' count unchanged, and a conditional branch pops its tested value.
                Select Case True
                    Case instruction.IsBranchInstruction(InstructionCode.Branch)
                        ' we move to the specified index
                        instructionIndex = instructionIndexes(DirectCast(instruction.Parameters(0), BranchParameter).Instruction)
                    Case instruction.IsBranchInstruction(InstructionCode.BranchNotZero) Or instruction.IsBranchInstruction(InstructionCode.BranchZero)
                        instructionIndex = instructionIndexes(DirectCast(instruction.Parameters(0), BranchParameter).Instruction)
                        ' 1 less element on the stack since it will be popped
                        stackCount -= 1
                    Case Else
                        ' Worked example: init pushes 3 so lowLimit is 3, code pushes 2 (count 5)
                        ' then pops 2 (count 3), then the restart is reached. The result is 5 and
                        ' the final count equals lowLimit.
                        index = instruction.GetInstructionStackModifierCount()
                        ' add the difference to the stack count
                        stackCount += index

                        ' save the total
                        If (stackCount > maxStackCount) Then maxStackCount = stackCount
                        instructionIndex += 1
                End Select

                ' if the stack count decreases, it means that we have a wrong code path
                If (stackCount < lowLimit) Then Throw New ApplicationException(My.Resources.Model_Strings.ProjectCodeCompiler_ComputeMaximumElements_CompilerError)
            Loop

            ' if the stack count has increased by the end (outside of initialization ), it probably means that
            ' the code path wasn't tested properly (or we have a closed loop)
            If (stackCount <> lowLimit) Then Throw New ApplicationException(My.Resources.Model_Strings.ProjectCodeCompiler_ComputeMaximumElements_CompilerError)

            Return maxStackCount
        End Function

        ''' <summary>
        ''' Assigns the address values for the different instructions
        ''' </summary>
        ''' <remarks></remarks>
        Protected Overridable Sub AssignAddresses()
            ' Addresses start at 0 and run on from init into code through the ByRef argument. For
            ' example, init instruction sizes 2 and 3 give addresses 0 and 2, and the first code
            ' instruction gets 5.
            Dim currentAddress As Integer

            AssignAddressesForInstructionsSet(currentAddress, Output.InitInstructions)
            AssignAddressesForInstructionsSet(currentAddress, Output.CodeInstructions)
        End Sub

        ''' <summary>
        ''' Assigns the instruction address for instructions in the given set instructions
        ''' </summary>
        ''' <param name="currentAddress">The current total value</param>
        ''' <param name="instructions">The instructions set to generate addresses for</param>
        ''' <remarks></remarks>
        Private Sub AssignAddressesForInstructionsSet(ByRef currentAddress As Integer, ByVal instructions As List(Of Instruction))
            Dim instruction As Instruction
            Dim instructionIndex As Integer

            Do While (instructionIndex < instructions.Count)
                instruction = instructions(instructionIndex)
                ' These instructions get no address and take no bytes.
                ' GenerateBinaryCodeForInstruction skips the same ones, so the two must stay in
                ' agreement.
                If (instruction.IntermediateLanguageOnly) Then
                    instructionIndex += 1
                Else
                    instruction.Address = currentAddress
                    currentAddress += instruction.TotalInstructionSize
                    instructionIndex += 1
                End If
            Loop
        End Sub

        ''' <summary>
        ''' Merges the given source output for all its composite blocks output into the given destination output
        ''' </summary>
        ''' <param name="sourceOutput">The source output to grab composite bock code from</param>
        ''' <param name="destinationOutput">The destination output to merge the code into</param>
        ''' <remarks></remarks>
        Protected Sub MergeCompositeBlocksOutput(ByVal sourceOutput As StackBasedOutput, ByVal destinationOutput As StackBasedOutput)
            ' merge the outputs for the composite blocks, so that we can have a single hierachy for all the blocks that
            ' will keep their unique ids
            For Each subOutput As StackBasedOutput In sourceOutput.CompositeBlockOutputs.Values
                ' Depth first, so nested composite code is appended before its parent's. At the
                ' top level source and destination are the same output, and that output's own code
                ' is not copied again.
                MergeCompositeBlocksOutput(subOutput, destinationOutput)
            Next

            If (sourceOutput IsNot destinationOutput) Then
                ' An empty composite output adds no code, but its RequiresStartup flag is still
                ' passed up.
                If (sourceOutput.IsEmpty = False) Then
                    destinationOutput.AddCodeInstruction(New CommentInstruction(""))
                    destinationOutput.AddCodeInstruction(New CommentInstruction(""))
                    ' Every output in CompositeBlockOutputs must have a CompositeBlock as its
                    ' Document; otherwise DirectCast throws.
                    destinationOutput.AddCodeInstruction(New CommentInstruction("---- Beginning of composite block '" & DirectCast(sourceOutput.Document, CompositeBlock).NamePath & "' ----"))

                    For Each instruction As Instruction In sourceOutput.CodeInstructions
                        destinationOutput.AddCodeInstruction(instruction)
                    Next

                    ' merge the debug points, so that the debugging can still be enabled with sub documents
                    For Each entry In sourceOutput.DebugPoints
                        ' The first entry for a key wins; later duplicates are skipped.
                        If (destinationOutput.DebugPoints.ContainsKey(entry.Key) = False) Then
                            destinationOutput.DebugPoints.Add(entry.Key, entry.Value)
                        End If
                    Next
                End If

                If (sourceOutput.RequiresStartup) Then destinationOutput.RequiresStartup = True
            End If
        End Sub

        ''' <summary>
        ''' Merges all the document outputs into a single output
        ''' </summary>
        ''' <remarks></remarks>
        Protected Sub MergeDocumentOutputs()
            Dim mainOutput As StackBasedOutput

            ' The merged output has no document. It becomes the only output at the end of this
            ' method.
            mainOutput = CreateCompilationOutput(Nothing)

            ' share its validator
            If (m_Outputs.Count > 0) Then
                mainOutput.ShareWithOutput(m_Outputs(0))
            Else
                mainOutput.SetErrorList(m_Errors)
            End If

            mainOutput.BeginCompilation()

            Dim documentFirstInstruction As Instruction
            Dim lastDocumentInstruction As Instruction
            Dim instruction As Instruction

            ' The merged layout is: for each document, a branch to it followed by a return
            ' NoOperation; then the Startup write; then the restart; then every document's code.
            ' Each document ends by branching back to its own NoOperation, so the main loop visits
            ' the documents in order.
            For Each subOutput As StackBasedOutput In m_Outputs
                ' get the first instruction of the destination
                documentFirstInstruction = subOutput.FirstCodeInstruction
                ' A document with no code gets no branch and no return.
                If (documentFirstInstruction IsNot Nothing) Then
                    ' get an output that will end the document

                    lastDocumentInstruction = CreateInstruction(InstructionCode.NoOperation, "Allow the document to know where to branch after")

                    ' add a branch to the start of the document
                    mainOutput.AddCodeInstruction(CreateBranchInstruction(InstructionCode.Branch, "Branch to document (" & subOutput.Document.Name & ")", documentFirstInstruction))
                    mainOutput.AddCodeInstruction(lastDocumentInstruction)

                    ' branch back to the original item
                    subOutput.AddCodeInstruction(CreateBranchInstruction(InstructionCode.Branch, "Return to main loop", lastDocumentInstruction))

                    ' insert a comment that notifies the beginning of the document
                    subOutput.CodeInstructions.Insert(0, New CommentInstruction(""))
                    ' The branch target is the instruction object fetched before these inserts, so
                    ' the comments placed ahead of it do not move the target.
                    subOutput.CodeInstructions.Insert(1, New CommentInstruction(""))
                    subOutput.CodeInstructions.Insert(2, New CommentInstruction("---- Beginning of document '" & subOutput.Document.Name & "' ----"))
                End If

                ' Composite code is appended after the document's return branch, so execution does
                ' not fall into it from the end of the document.
                MergeCompositeBlocksOutput(subOutput, subOutput)

                ' notify that the code was generated
                mainOutput.RequiresStartup = mainOutput.RequiresStartup Or subOutput.RequiresStartup
            Next

            ' add a special instruction that evaluates the value of the startup and initializes the permanent initial stack
            ' if necessary
            If (mainOutput.RequiresStartup) Then
                ' This runs after every document in each pass. Init pushes 1 into the Startup
                ' slot, so documents see 1 on the first pass and 0 after it.
                mainOutput.AddCodeInstruction(CreateInstruction(InstructionCode.PushData, "Push 0 for the Startup", CreateDataParameter(0)))
                mainOutput.AddCodeInstruction(CreateInstruction(InstructionCode.PopReverse, "Write the Startup value", CreateStackPointerParameter(0)))
            End If

            ' generate the restart instruction
            GenerateRestartInstruction(mainOutput)

            ' copy all the instructions of all documents into the main output
            For Each subOutput As StackBasedOutput In m_Outputs
                ' copy all the instructions from the result output into the main output
                For Each instruction In subOutput.CodeInstructions
                    mainOutput.AddCodeInstruction(instruction)
                Next

                ' copy the entries from all the sub output in the main output
                For Each entry In subOutput.DebugPoints
                    ' Unlike the composite merge, keys are not checked for duplicates here.
                    mainOutput.DebugPoints.Add(entry.Key, entry.Value)
                Next
            Next

            ' if the startup variable is required to be loaded, add a pseudo Persistent value to cause the
            ' Reverse stack shift during code generation
            If (mainOutput.RequiresStartup) Then
                ' The pseudo port and the init push are both inserted at index 0 and must stay
                ' paired. The Startup value fills the first persistent slot, which matches stack
                ' pointer 0 in the write above.
                mainOutput.PersistentValuePorts.Insert(0, New OutputPort(Nothing, "Temp", PortType.Numeric))
                mainOutput.InitInstructions.Insert(0, CreateInstruction(InstructionCode.PushData, "Push 1 as the initial value of the Startup", CreateDataParameter(1)))
            End If

            ' add the initialization of the false values of the shared temporary stack values in the init section, so that we don't lose them
            ' when the continuous code execution stack grows
            For index As Integer = 0 To mainOutput.MaximumTemporaryValuesOnReverseStack - 1
                ' AddInitInstruction appends, so these pushes come after all other init
                ' instructions. A maximum of 0 adds none.
                mainOutput.AddInitInstruction(CreateInstruction(InstructionCode.PushData, "Push 0 for the temporary values on the reverse stack", CreateDataParameter(0)))
            Next

            ' clear the output list and add the main output
            m_Outputs.Clear()
            ' From here on Output returns the merged output.
            m_Outputs.Add(mainOutput)
        End Sub

        ''' <summary>
        ''' Generates the restart instruction for the given compilation buffer
        ''' </summary>
        ''' <remarks></remarks>
        Protected MustOverride Sub GenerateRestartInstruction(ByVal intoOutput As StackBasedOutput)

        ''' <summary>
        ''' Generates all the intermediate code lines and sets it in the compilation output
        ''' </summary>
        ''' <remarks></remarks>
        Protected Overridable Sub GenerateIntermediateCode()
            ' The count carries on from init into code and follows listing order, not branch
            ' paths.
            Dim stackCount As Integer

            Output.AppendIntermediateCodeLine(" ADDRESS  STACK   INSTRUCTION CODE  PARAMETER1   PARAMETER2")
            Output.AppendIntermediateCodeLine("--------- -----   ----------- ---- ------------ ------------")

            If (Output.InitInstructions.Count > 0) Then
                ' generate the intermediate code for all the init instructions
                For Each instruction In Output.InitInstructions
                    GenerateIntermediateCodeForInstruction(instruction, stackCount)
                Next

                Output.AppendIntermediateCodeLine("---- End of initialization section ----")
                Output.AppendIntermediateCodeLine()
            End If

            ' generate the intermediate code for all instructions
            For Each instruction In Output.CodeInstructions
                GenerateIntermediateCodeForInstruction(instruction, stackCount)
            Next
        End Sub

        ''' <summary>
        ''' Generates the code to represent the instruction in the Full ASCII format
        ''' </summary>
        ''' <param name="theInstruction">The instruction to generate the code for</param>
        ''' <param name="currentStackCount">The current stack count value</param>
        ''' <remarks></remarks>
        Private Sub GenerateIntermediateCodeForInstruction(ByVal theInstruction As Instruction, ByRef currentStackCount As Integer)
            If (TypeOf theInstruction Is CommentInstruction) Then
                ' comment instruction only needs to have a portion of the comment printed
                Output.AppendIntermediateCodeLine(theInstruction.Comment)
            Else
                Dim instruction As Instruction = theInstruction
                Dim instructionText As String = String.Empty

                ' Worked example: with AddressSize 2 and Address 26 this gives "001A",
                ' right-aligned in 9 characters.
                instructionText &= Convert.ToString(instruction.Address, 16).ToUpper.PadLeft(AddressSize * 2, "0"c).PadLeft(9)
                ' Worked example: a count of 7 prints as "07".
                instructionText &= " " & currentStackCount.ToString.PadLeft(2, "0"c).PadLeft(5)
                instructionText &= "   " & instruction.GetInstructionText().PadRight(11)
                ' Worked example: code 10 prints as "0x0A".
                instructionText &= " "c & "0x" & Convert.ToString(instruction.Code, 16).ToUpper.PadLeft(2, "0"c)

                ' add each parameter code
                For Each param As InstructionParameter In instruction.Parameters
                    instructionText &= " "c & instruction.GetParameterStringValue(param).PadLeft(12)
                Next

                ' add the comment
                If (String.IsNullOrEmpty(instruction.Comment) = False) Then
                    ' Comments start at column 64 unless the instruction text is already longer.
                    instructionText = instructionText.PadRight(64)
                    instructionText &= "// " & instruction.Comment
                End If

                ' add a new line, and go on to the next line
                Output.AppendIntermediateCode(instructionText)
                Output.AppendIntermediateCodeLine()

                ' increase the stack count
                currentStackCount += instruction.GetInstructionStackModifierCount()
            End If
        End Sub

        ''' <summary>
        ''' Generates a summary for the compilation process
        ''' </summary>
        ''' <remarks></remarks>
        Protected Overridable Sub GenerateSummary()
            With Output
                .Summary.Add("SUMMARY")
                .Summary.Add("-------")
                .Summary.Add("Total code size: " & .TotalCodeSize & " bytes")
                .Summary.Add("RAM for permanent values: " & .PersistentValuePorts.Count)
                ' Worked example: a RamUsage of 12 with 4 persistent values gives 8 for code
                ' execution.
                .Summary.Add("RAM for code execution: " & .RamUsage - .PersistentValuePorts.Count)
                .Summary.Add("Total RAM usage: " & .RamUsage)

                .Summary.Add("Number of init instructions: " & .InitInstructions.Count)
                .Summary.Add("Number of code instructions: " & .CodeInstructions.Count)
                .Summary.Add("Total number of instructions: " & (.InitInstructions.Count + .CodeInstructions.Count))


                .Summary.Add("Compiled in: " & .CompilationTime.TotalSeconds & " seconds")
            End With
        End Sub

        ''' <summary>
        ''' Generates the binary code and stores it into the outputs
        ''' </summary>
        ''' <remarks></remarks>
        Protected Sub GenerateBinaryCode()
            ' Bytes go out init first, then code, which is the same order AssignAddresses uses, so
            ' byte offsets line up with the assigned addresses.
            For Each instruction In Output.InitInstructions
                GenerateBinaryCodeForInstruction(instruction)
            Next

            For Each instruction In Output.CodeInstructions
                GenerateBinaryCodeForInstruction(instruction)
            Next
        End Sub

        ''' <summary>
        ''' Generates the binary code for the given instruction
        ''' </summary>
        ''' <param name="instruction">The instruction to generate the binary code for</param>
        ''' <remarks></remarks>
        Private Sub GenerateBinaryCodeForInstruction(ByVal instruction As Instruction)
            If (instruction.IntermediateLanguageOnly = False) Then
                ' add the instruction code
                Output.AppendByteCodeValue(CByte(instruction.Code))

                For Each parameter As InstructionParameter In instruction.Parameters
                    Dim byteValues As Byte() = instruction.GetParameterBytes(parameter)

                    ' add the bytes
                    Output.AppendByteValues(byteValues, 0, byteValues.Length)
                Next
            End If
        End Sub

        Private Sub GenerateCompilationError(ByVal block As Block, ByVal port As IPort, ByVal message As String, ByVal severity As ErrorSeverity) Implements IProjectCompiler.GenerateCompilationError
            Dim error_ As New CompilationError
            error_.Block = block
            ' block may be Nothing, as it is for project-level errors; the Document is set only
            ' when a block is given.
            If (block IsNot Nothing) Then error_.Document = block.Document
            error_.Port = port
            error_.Severity = severity
            error_.Message = message
            ' Errors is m_Errors, the list shared with every output.
            Errors.Add(error_)
        End Sub

        Private Sub GenerateCompilationError(ByVal resource As Configuration.ResourceUsageInfo, ByVal port As IPort, ByVal message As String, ByVal severity As ErrorSeverity) Implements IProjectCompiler.GenerateCompilationError
            Dim error_ As New CompilationError
            error_.Resource = resource
            error_.Port = port
            error_.Severity = severity
            error_.Message = message
            ' Resource errors never carry a block or a document.
            Errors.Add(error_)
        End Sub
    End Class
End Namespace
