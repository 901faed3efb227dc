Imports Braretix.Gpl.Model.Compilation
Imports Braretix.Gpl.Model.Compilation.IP.Tasks
Imports Braretix.Gpl.Model.Compilation.StackBased
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP.Synchronization
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP

Namespace Compilation.IP
  Public Class IPOutputSender
    Inherits OutputSender

    'There is only one program on IP, so there is no instance id.
    Private Const ProgramObjectInstanceId As Integer = 1

    Protected Overrides Sub InternalSendOutputToDevice(output As CompilationOutput, [platform] As Platform, project As Project)
      'Make sure the program size does not exceed the maximum
      If output.RamUsage > platform.Compiler.MaximumRamSize Then
        Throw New CompiledCodeTooLargeException(String.Format(My.Resources.Model_Strings.ProjectCodeCompiler_VerifyStackSize_ErrorMessage, output.RamUsage, platform.Compiler.MaximumRamSize), output.RamUsage, platform.Compiler.MaximumRamSize)
      End If

      ' The casts expect an IP platform and an IPOutput; any other type makes CType throw
      ' InvalidCastException before anything reaches the device.
      Dim configSynchroniser As New IPConfigurationSynchronizer(CType([platform], IPPlatform), project, CType(output, IPOutput))
      ' StopProgram sits inside the Try, so RestartProgram in the Finally still runs when
      ' stopping, analysis or either update throws, and the exception then continues to the
      ' caller.
      Try
        'Stop program execution and report tasks list
        configSynchroniser.StopProgram()

        'Check configuration, then update the device
        configSynchroniser.AnalyzeProgramCode()
        configSynchroniser.AnalyzeConfiguration()
        ' Both analysis steps come before either write, so a problem raised during analysis throws
        ' before UpdateDevice or UpdateDeviceProgram touch the device.
        configSynchroniser.UpdateDevice()
        configSynchroniser.UpdateDeviceProgram()

      Finally
        configSynchroniser.RestartProgram()
      End Try
    End Sub

  End Class

  Public Class IPCompositeBlockCodeCompiler
    Inherits StackBasedCompositeBlockCodeCompiler

    Public Sub New(platform As IPPlatform)
      MyBase.New(platform)
      ' Initialize runs after the base constructor and calls the overridable
      ' CreateCompilationHandler, so a subclass override executes before that subclass's own
      ' constructor body has run.
      Me.Initialize()
    End Sub

    Private Sub Initialize()
      ' Context code operations
      Dim compilation As IPCompilation = CreateCompilationHandler()

      ' Blocks generating code
      For Each pair As KeyValuePair(Of Type, BlockCompilationCallback) In compilation.GetCompilationMethods()
        ' Each entry pairs a block type with the callback that emits code for that type.
        RegisterCompilationMethod(pair.Key, pair.Value)
      Next pair

      ' Connection verification
      For Each pair As KeyValuePair(Of Type, BlockConnectionVerificationCallback) In compilation.GetConnectionVerificationMethods()
        RegisterConnectionVerificationMethod(pair.Key, pair.Value)
      Next pair
    End Sub

    ''' <summary>
    ''' Overridable so a derived compiler can supply its own IPCompilation; the handler is built
    ''' around this compiler instance.
    ''' </summary>
    Protected Overridable Function CreateCompilationHandler() As IPCompilation
      Return New IPCompilation(Me)
    End Function

    Protected Overrides Function CreateStack() As Stack
      Return New IPStack(Me)
    End Function

    ''' <summary>
    ''' Instructions come from the shared IPCompilation.GetInstruction lookup and are cast to
    ''' IPInstruction, so a code that yields another Instruction type throws InvalidCastException.
    ''' Parameters are appended in call order; a ParamArray called with no extra arguments gives an
    ''' empty array, so the Nothing test only matters when Nothing is passed explicitly.
    ''' </summary>
    Public Overrides Function CreateInstruction(code As InstructionCode, comment As String, ParamArray parameters() As InstructionParameter) As Instruction
      Dim instruction As IPInstruction = CType(IPCompilation.GetInstruction(code), IPInstruction)

      ' Give proper name to instruction
      instruction.Comment = comment

      ' Add parameters to instruction
      If parameters IsNot Nothing Then
        instruction.Parameters.AddRange(parameters)
      End If

      Return instruction
    End Function

    ''' <summary>
    ''' The branch gets a single IPBranchParameter that holds the destination Instruction object
    ''' itself rather than a numeric address.
    ''' </summary>
    Public Overrides Function CreateBranchInstruction(branchCode As InstructionCode, comment As String, destinationInstruction As Instruction) As Instruction
      'Set comment
      Dim instruction As IPInstruction = CType(IPCompilation.GetInstruction(branchCode), IPInstruction)
      instruction.Comment = comment

      'Add instruction parameter
      instruction.Parameters.Add(New IPBranchParameter(destinationInstruction))

      Return instruction
    End Function

    Public Overrides Function CreateDataParameter(value As Double) As LiteralParameter
      Return New IPDataParameter(value)
    End Function

    ''' <summary>
    ''' Stack pointer and collection index parameters are both built with the same constant 2, while
    ''' numeric data values go through IPDataParameter instead.
    ''' </summary>
    Public Overrides Function CreateStackPointerParameter(value As Integer) As LiteralParameter
      Return New LiteralParameter(value, 2)
    End Function

    Public Overrides Function CreateCollectionIndexParameter([collection] As IEnumerable, element As Object) As CollectionIndexParameter
      Return New CollectionIndexParameter([collection], element, 2)
    End Function

    ''' <summary>
    ''' A composite block nested inside this one gets a fresh composite compiler for the same
    ''' platform, so nesting of any depth is handled recursively.
    ''' </summary>
    Protected Overrides Function CreateCompositeBlockCodeCompiler() As StackBasedCompositeBlockCodeCompiler
      Return New IPCompositeBlockCodeCompiler(CType(Me.Platform, IPPlatform))
    End Function

    Protected Overrides Function CreateCompilationOutput(document As IDrawingDocument) As StackBasedOutput
      Return New IPOutput(document, Nothing)
    End Function

  End Class

  Public Class IPOutput
    Inherits StackBasedOutput

    ''' <summary>
    ''' Initializes a new instance of the <see cref="IPOutput" /> class.
    ''' </summary>
    ''' <param name="document"></param>
    ''' <param name="projectCompiler"></param>
    Public Sub New(document As IDrawingDocument, projectCompiler As IProjectCompiler)
      MyBase.New(document, projectCompiler)
    End Sub

    ''' <summary>
    ''' Adds one instruction to collect data for the debug point.  Creates a debug point if required.
    ''' </summary>
    ''' <param name="output"></param>
    Public Overrides Sub AddDebugPoint(output As Shapes.Blocks.IOutputPort)
      ' Returning early keeps exactly one AccumulateDebugValue instruction and one debug point per
      ' output port, even when the same port is requested again.
      If ContainsDebugPoint(output) Then
        Return
      End If
      Dim instruction As IPInstruction = New IPInstruction(IPInstructionCode.AccumulateDebugValue)
      AddCodeInstruction(instruction)

      ' The debug point holds the instruction just appended, tying the collected value to that
      ' position in the code.
      DebugPoints.Add(output, New Debug.IP.IPDebugPoint(output.Block, output, instruction))
    End Sub


    ''' <summary>
    ''' Returns compiled code size or zero if not compiled yet.
    ''' </summary>
    ''' <returns></returns>
    Public Function GetCompiledCodeSize() As Integer
      ' The finished ByteCode takes precedence; the in-progress buffer is read only while ByteCode
      ' is still Nothing.
      If Me.ByteCode IsNot Nothing Then
        Return Me.ByteCode.Length
      ElseIf Me.ByteCodeDuringCompilation IsNot Nothing Then
        Return CInt(Me.ByteCodeDuringCompilation.Length)
      End If
      ' Nothing converts to 0 for an Integer, so the result is zero when neither buffer exists
      ' yet.
      Return Nothing
    End Function

    Public Overrides ReadOnly Property TotalCodeSize As Integer
      Get
        ' Size is the end of the last instruction: a last instruction at address 40 with a total
        ' size of 6 gives 46, and an output with no instructions gives 0.
        Dim lastInstruction As IPInstruction = CType(Me.LastCodeInstruction, IPInstruction)
        If lastInstruction IsNot Nothing Then
          Return lastInstruction.Address + lastInstruction.TotalInstructionSize
        Else
          Return 0
        End If
      End Get
    End Property
  End Class

  Public Class IPProjectCodeCompiler
    Inherits StackBasedProjectCodeCompiler

    '   0        2        4        6                              
    '   +--------+--------+--------+-----------/ /---------------+
    '   | 16-bit | 16-bit | 16-bit |                             |
    '   |  CRC   | runtime|  code  |      program bytecode       |
    '   |        | version| length |                             |
    '   +--------+--------+--------+-----------/ /---------------+
    Public Const CRCPosition As Integer = 0
    Public Const CRCSize As Integer = 2

    ''' <summary>
    ''' These constants refer to ones declared further down; constant values in VB do not depend on
    ''' declaration order.
    ''' </summary>
    Public Const CodeLengthPosition As Integer = DeviceRuntimeVersionPosition + DeviceRuntimeVersionSize
    Public Const CodeLengthSize As Integer = 2

    ''' <summary>
    ''' Traced from the constants: DeviceRuntimeVersionPosition = 0 + 2 = 2, CodeLengthPosition = 2
    ''' + 2 = 4, CodeStartPosition = 4 + 2 = 6, matching the header diagram.
    ''' </summary>
    Public Const CodeStartPosition As Integer = CodeLengthPosition + CodeLengthSize

    'According to the table above, the program is stored at offset zero.
    'Reference to program address on the code is therefore absolute
    Public Const CodeAddressingOffset As Integer = 0

    Public Const DeviceRuntimeVersion As Integer = 5
    Public Const DeviceRuntimeVersionPosition As Integer = CRCPosition + CRCSize
    Public Const DeviceRuntimeVersionSize As Integer = 2

    ''' <summary>
    ''' 256 * 1024 = 262144 is the limit IPOutputSender compares RamUsage against when this is the
    ''' platform's compiler.
    ''' </summary>
    Public Overrides ReadOnly Property MaximumRamSize As Integer
      Get
        Return 256 * 1024
      End Get
    End Property

    ''' <summary>
    ''' Integer.MaxValue means this property sets no practical bound on code size.
    ''' </summary>
    Public Overrides ReadOnly Property MaximumCodeSize As Integer
      Get
        Return Integer.MaxValue
      End Get
    End Property

    ''' <summary>
    ''' Addresses are 4 bytes wide, unlike the 16-bit header fields above.
    ''' </summary>
    Public Overrides ReadOnly Property AddressSize As Integer
      Get
        Return 4
      End Get
    End Property

    Public Sub New(platform As IPPlatform)
      MyBase.New(platform)
      Me.Initialize()
    End Sub

    Private Sub Initialize()
      ' Context code operations
      Dim compilation As IPCompilation = CreateCompilationHandler()

      ' Blocks generating code
      For Each pair As KeyValuePair(Of Type, BlockCompilationCallback) In compilation.GetCompilationMethods()
        RegisterCompilationMethod(pair.Key, pair.Value)
      Next pair

      ' Connection verification
      For Each pair As KeyValuePair(Of Type, BlockConnectionVerificationCallback) In compilation.GetConnectionVerificationMethods()
        RegisterConnectionVerificationMethod(pair.Key, pair.Value)
      Next pair
    End Sub

    Protected Overridable Function CreateCompilationHandler() As IPCompilation
      Return New IPCompilation(Me)
    End Function

    Protected Overrides Function CreateStack() As Stack
      Return New IPStack(Me)
    End Function

    Public Overrides Function CreateInstruction(code As InstructionCode, comment As String, ParamArray parameters() As InstructionParameter) As Instruction
      Dim instruction As IPInstruction = CType(IPCompilation.GetInstruction(code), IPInstruction)

      ' Give proper name to instruction
      instruction.Comment = comment

      ' Add parameters to instruction
      If parameters IsNot Nothing Then
        instruction.Parameters.AddRange(parameters)
      End If

      Return instruction
    End Function

    Public Overrides Function CreateBranchInstruction(branchCode As InstructionCode, comment As String, destinationInstruction As Instruction) As Instruction
      'Set comment
      Dim instruction As IPInstruction = CType(IPCompilation.GetInstruction(branchCode), IPInstruction)
      instruction.Comment = comment

      'Add instruction parameter
      instruction.Parameters.Add(New IPBranchParameter(destinationInstruction))

      Return instruction
    End Function

    Public Overrides Function CreateDataParameter(value As Double) As LiteralParameter
      Return New IPDataParameter(value)
    End Function

    Public Overrides Function CreateStackPointerParameter(value As Integer) As LiteralParameter
      Return New LiteralParameter(value, 2)
    End Function

    Public Overrides Function CreateCollectionIndexParameter([collection] As IEnumerable, element As Object) As CollectionIndexParameter
      Return New CollectionIndexParameter([collection], element, 2)
    End Function

    Protected Overrides Function CreateCompositeBlockCodeCompiler() As StackBasedCompositeBlockCodeCompiler
      Return New IPCompositeBlockCodeCompiler(CType(Me.Platform, IPPlatform))
    End Function

    Protected Overrides Function CreateCompilationOutput(document As IDrawingDocument) As StackBasedOutput
      ' Passing Me gives top-level outputs their project compiler, which outputs from the
      ' composite compiler do not receive.
      Return New IPOutput(document, Me)
    End Function

    ''' <summary>
    ''' An empty program first gets a NoOperation so FirstCodeInstruction is not Nothing when the
    ''' branch parameter is built; otherwise the restart branch would have no target.
    ''' </summary>
    Protected Overrides Sub GenerateRestartInstruction(intoOutput As StackBasedOutput)
      'Make sure there is something in the program
      If intoOutput.FirstCodeInstruction Is Nothing Then
        intoOutput.AddCodeInstruction(CreateInstruction(InstructionCode.NoOperation, "Nothing to do, so place a NOP to allow the restart instruction to jump somewhere."))
      End If

      'Use a BAS instruction to branch back to the beginning of the file.
      Dim returnInstruction As Instruction = New IPInstruction(IPInstructionCode.BranchToStart, "Restart the program", {New IPBranchParameter(intoOutput.FirstCodeInstruction)})

      ' Mark it as the restart instruction
      returnInstruction.IsRestartInstruction = True
      ' Appended after all other code and flagged IsRestartInstruction, the BranchToStart sends
      ' execution back to the first instruction so the program loops.
      intoOutput.AddCodeInstruction(returnInstruction)
    End Sub

  End Class

End Namespace
