' Generates stack-machine instructions for the BACnet platform and packages the resulting byte
' code. The multi-sensor and dynamic loader routines in BacnetCompilation append instructions to
' m_Compiler.Output, while OrderStack and CopyPort duplicate one value into several stack
' positions. The project compiler and the composite compiler both register the same
' BacnetCompilation callbacks, and they build BacnetInstruction, BacnetStack, BacnetOutput and
' parameter objects for the shared stack-based base classes. BacnetOutput reserves a six-byte
' header when compilation begins. After code generation, the project compiler fills that header
' with the code length, a CRC16 and the runtime version.
Option Strict On
Option Explicit On

Imports Braretix.Gpl.Info.Bacnet
Imports Braretix.Gpl.Model.Compilation.StackBased
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.Bacnet

Namespace Compilation.Bacnet

  ''' <summary>
  ''' This class compiled each block also based on their functions
  ''' </summary>
  Partial Public Class BacnetCompilation

    ''' <summary>
    ''' Emits the instructions for one port of a multi-sensor block. In WriteValue mode it writes an
    ''' input port. In any other mode it reads the output that port stands for, choosing the device
    ''' literal and any bit extraction by which group of ports it belongs to.
    ''' </summary>
    Private Sub GenerateMultiSensor(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As Gpl.Model.Shapes.Blocks.IPort)

      Dim Multi As Shapes.Blocks.Bacnet.BacnetMultiSensor = DirectCast(node.Block, Shapes.Blocks.Bacnet.BacnetMultiSensor)
      ' For example, a block with Index 2 gives 2 << 16 = 131072, so the port number ends up in
      ' the low 16 bits.
      Dim data As Integer = Multi.Index << 16 '2 key elements of config are created, resourceIndex (16 bit shifted for the left of the CV) and CV (index in config) in the next few lines
      If (generationMode = InstructionGenerationMode.WriteValue) Then
        ' The low part is the port's position in InputPorts. For Index 2 and the fourth input
        ' port, data = 131072 Or 3 = 131075.
        data = data Or Multi.InputPorts.IndexOf(port)
        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & data & " to specify the index of the element to write.", New BacnetDataParameter(data)))
        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PopDevice, "Write the " & port.Name & " value.", New LiteralParameter(CType(159, Double), 1)))
      Else
        ' Select Case True takes the first case whose expression is True. A port matching none of
        ' the cases emits no instructions at all.
        Select Case True

          'Multi.GetOutputNumberFromPort Return all the number relative to the output with respect to this multi
          Case port Is Multi.SensorSpaceTempOutput, port Is Multi.SensorLuxLevelOutput, port Is Multi.SensorMotionOutput, port Is Multi.RemoteSpaceTempOutput, port Is Multi.RemoteSetpointOutput, port Is Multi.RemoteOccupancyOutput, port Is Multi.RemoteFanSpeedOutput, port Is Multi.LastGroupUpdatedOutput, port Is Multi.LastGroupCommandOutput, port IsNot Multi.GroupUpdateOutput AndAlso port.Name.StartsWith("Group", StringComparison.InvariantCultureIgnoreCase)
            ' The last alternative of this case matches every other port whose name starts with
            ' "Group" in any letter case. It excludes GroupUpdateOutput, which has its own case
            ' below.
            data = data Or Multi.GetOutputNumberFromPort(port)
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & data & " for the index of the resource and the input.", New BacnetDataParameter(data)))
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the " & port.Name & " value.", New LiteralParameter(CType(158, Double), 1)))

          Case port Is Multi.SensorSpaceTempReliabilityOutput, port Is Multi.RemoteSpaceTempReliabilityOutput, port Is Multi.SensorLuxLevelReliabilityOutput
            data = data Or Multi.GetOutputNumberFromPort(port)
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & data & " to specify the index of the element to read.", New BacnetDataParameter(data)))
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the Reliability value.", New LiteralParameter(CType(162, Double), 1)))

          Case port Is Multi.SensorSpaceTempFaultOutput, port Is Multi.RemoteSpaceTempFaultOutput, port Is Multi.SensorLuxLevelFaultOutput

            data = data Or Multi.GetOutputNumberFromPort(port)
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & data & " to specify the index for the Fault output.", New BacnetDataParameter(data)))
            ' Fault and OutOfService both read with the same device literal, then isolate a
            ' different bit of the returned flags.
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the MultiSensor", New LiteralParameter(CType(160, Double), 1)))
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & 1 & " to specify the number of bits to shift.", New BacnetDataParameter(1)))
            ' Shifting right by 1 and masking with 1 keeps bit 1. For example, flags 10 (binary
            ' 1010) shift to 5, and 5 And 1 = 1.
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitShiftRight, "Shift the flags to read the Fault"))
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push 1 to mask the bit.", New BacnetDataParameter(1)))
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitwiseAnd, "Mask the bit."))

          Case port Is Multi.SensorSpaceTempOutOfServiceOutput, port Is Multi.RemoteSpaceTempOutOfServiceOutput, port Is Multi.SensorLuxLevelOutOfServiceOutput
            data = data Or Multi.GetOutputNumberFromPort(port)
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & data & " to specify the index of the element to read.", New BacnetDataParameter(data)))
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the StatusFlags of the MultiSensor", New LiteralParameter(CType(160, Double), 1)))
            ' A shift of 3 keeps bit 3 instead. Flags 10 shift to 1, and 1 And 1 = 1.
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & 3 & " to specify the number of bits to shift.", New BacnetDataParameter(3)))
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitShiftRight, "Shift the flags to read the OutOfService"))
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push 1 to mask the bit.", New BacnetDataParameter(1)))
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitwiseAnd, "Mask the bit."))

          Case port Is Multi.RemoteSetpointUpdateOutput, port Is Multi.RemoteFanSpeedUpdateOutput, port Is Multi.RemoteOccupancyUpdateOutput
            data = data Or Multi.GetOutputNumberFromPort(port)
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & data & " to specify the index of the element to read.", New BacnetDataParameter(data)))
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the " & port.Name & " value.", New LiteralParameter(CType(163, Double), 1)))

          Case port Is Multi.GroupUpdateOutput
            ' The group update reads with the output number of LastGroupUpdatedOutput, not of its
            ' own port, and uses the same device literal as the update outputs above.
            data = data Or Multi.GetOutputNumberFromPort(Multi.LastGroupUpdatedOutput)
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & data & " to specify the index of the element to read.", New BacnetDataParameter(data)))
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the GroupUpdate value.", New LiteralParameter(CType(163, Double), 1)))

          Case port Is Multi.NumberOutput
            ' No device read is emitted here. The block's Index + 1 is pushed as a constant, so
            ' Index 0 yields 1.
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & Multi.Index + 1 & " to specify the index for the Number output.", New BacnetDataParameter(Multi.Index + 1)))

        End Select
      End If

    End Sub

    ''' <summary>
    ''' As the instruction comments state, this pushes the value at stack offset indexCopy and then
    ''' moves the new top (offset 0) to offset indexMoveTarget. Offsets use the one-byte stack
    ''' pointer parameter.
    ''' </summary>
    Private Sub CopyPort(ByVal portname As String, ByVal indexCopy As Integer, ByVal indexMoveTarget As Integer)

      m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.Push, "Push the " & portname & " on stack", m_Compiler.CreateStackPointerParameter(indexCopy)))
      m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.Move, "Move the " & portname & " in the correct position", m_Compiler.CreateStackPointerParameter(0), m_Compiler.CreateStackPointerParameter(indexMoveTarget)))

    End Sub

    ''' <summary>
    ''' Duplicates the value of portToCopy so that each consumer has its own stack copy. The first
    ''' stage adds one copy per connected output. The second stage adds copies among the connected
    ''' inputs and inserts portToCopy into listConnectedInputs, which changes the caller's
    ''' collection.
    ''' </summary>
    Private Sub OrderStack(ByVal portToCopy As Shapes.Blocks.InputPort, ByVal inputOnly As Boolean, ByVal listConnectedInputs As Shapes.Blocks.PortCollection, ByVal listConnectedOutputs As Shapes.Blocks.PortCollection, ByVal listExcludedInputs As List(Of Shapes.Blocks.InputPort), ByVal indexToCopy As Integer)

      Dim numberOutput As Integer = listConnectedOutputs.Count()
      Dim numberInputs As Integer = listConnectedInputs.Count()
      Dim numberExcludedInputs As Integer = listExcludedInputs.Count()

      ' Only excluded inputs that are physically connected reduce the count. Unconnected excluded
      ' inputs have nothing on the stack to account for.
      For Each excludedInput As Shapes.Blocks.InputPort In listExcludedInputs
        If (excludedInput.IsConnectedPhysically = False) Then
          numberExcludedInputs = numberExcludedInputs - 1
        End If
      Next

      Dim Index As Short = 1

      If inputOnly = False Then

        ' Copies are made when there are several outputs, or when there is one output and at least
        ' one input that is not excluded.
        If numberOutput > 1 Or (numberOutput = 1 AndAlso (numberInputs - numberExcludedInputs) > 0) Then

          'number of incoming input link > 0, so 0 numberExcludedInput push is remove after duplication
          If numberInputs - numberExcludedInputs = 0 Then
            ' Starting at 2 makes one copy fewer. For example, with 2 outputs and no remaining
            ' inputs, the loop runs only for i = 2, so it makes one copy.
            Index = 2
          End If

          ' With 3 outputs and at least one remaining input, Index stays 1 and the loop makes
          ' three copies, each moved to offset numberInputs.
          For i As Short = Index To CShort(numberOutput)
            CopyPort(portToCopy.DisplayName, indexToCopy, numberInputs)
          Next

        End If

      End If

      ' CountInputConnectedGood counts the insertions made so far. Each insertion shifts the later
      ' inputs one place to the right, so it is added to k - 1 to reach the original port.
      Dim IsFirstInputMove As Boolean = False
      Dim CountInputConnectedGood As Integer = 0

      If numberInputs - numberExcludedInputs > 1 Then

        'Order for the new Input duplicated 

        For k As Integer = 1 To numberInputs

          Dim AddInput = True

          For Each excludedInput As Shapes.Blocks.InputPort In listExcludedInputs
            ' Exclusion is decided by comparing port names, not object identity.
            If listConnectedInputs.Item(k - 1 + CountInputConnectedGood).Name = excludedInput.Name Then
              AddInput = False
            End If
          Next

          If AddInput Then
            ' The first non-excluded input keeps the original value, and only the later ones get
            ' copies. Trace with inputs [A, B, C] and no exclusions: A is skipped. B at position 1
            ' gets a copy, giving [A, P, B, C]. C at position 3 gets a copy, giving [A, P, B, P,
            ' C].
            If IsFirstInputMove Then
              CopyPort(portToCopy.DisplayName, indexToCopy, k - 1 + CountInputConnectedGood)
              listConnectedInputs.Insert(k - 1 + CountInputConnectedGood, portToCopy)
              CountInputConnectedGood = CountInputConnectedGood + 1
            Else
              IsFirstInputMove = True
            End If
          End If

        Next
      End If

    End Sub

    ''' <summary>
    ''' Emits code only when writing the loader's first input port. Every other port and mode
    ''' produces nothing.
    ''' </summary>
    Private Sub GenerateDynamicAssemblyLoader(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As Gpl.Model.Shapes.Blocks.IPort)
      Dim loader As Shapes.Blocks.DynamicAssemblyLoader = DirectCast(node.Block, Shapes.Blocks.DynamicAssemblyLoader)

      If ( _
        generationMode = InstructionGenerationMode.WriteValue AndAlso _
        port Is loader.InputPorts(0) _
      ) Then
        ' The count of connected dynamic inputs goes into the LoadDynamicConfig instruction as a
        ' one-byte literal.
        Dim paramCount As Integer = loader.GetNumberOfConnectedDynamicInputs()
        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.LoadDynamicConfig, _
                                                                   "Loads the dynamic config, number specified at TOS", _
                                                                   New LiteralParameter(paramCount, 1)))

        ' When the first output has no physical link, nothing consumes the result, so a Drop is
        ' emitted to keep the value off the stack.
        If Not DirectCast(loader.OutputPorts(0), Shapes.Blocks.OutputPort).IsConnectedPhysically Then
          m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.Drop, New LiteralParameter(0D, 1)))
        End If
      End If
    End Sub

  End Class

  ''' <summary>
  ''' Compiler used for the inside of composite blocks. It registers the same BacnetCompilation
  ''' callbacks as the project compiler and makes the same instruction and parameter types.
  ''' </summary>
  Public Class BacnetCompositeBlockCodeCompiler
    Inherits StackBasedCompositeBlockCodeCompiler

    Public Sub New(ByVal platform As BacnetPlatform)
      MyBase.New(platform)

      ' The callbacks must be registered in the constructor, before any block is compiled through
      ' this instance.
      Initialize()
    End Sub

    Private Sub Initialize()
      Dim compilation As New BacnetCompilation(Me)

      ' Each block type maps to one compilation callback, which the base class dispatches to by
      ' type.
      For Each entry As KeyValuePair(Of Type, BlockCompilationCallback) In compilation.GetCompilationMethods()
        RegisterCompilationMethod(entry.Key, entry.Value)
      Next entry

      For Each entry As KeyValuePair(Of Type, BlockConnectionVerificationCallback) In compilation.GetConnectionVerificationMethods()
        RegisterConnectionVerificationMethod(entry.Key, entry.Value)
      Next entry
    End Sub

    Protected Overrides Function CreateStack() As Stack
      Return New BacnetStack(Me)
    End Function

    Public Overrides Function CreateInstruction(ByVal code As InstructionCode, ByVal comment As String, ByVal ParamArray parameters() As InstructionParameter) As Instruction
      ' The instruction object comes from BacnetCompilation.GetInstruction for the given code. The
      ' comment and parameters are then set on it, and a null ParamArray leaves the parameters
      ' untouched.
      Dim result As BacnetInstruction = CType(BacnetCompilation.GetInstruction(code), BacnetInstruction)

      result.Comment = comment
      If parameters IsNot Nothing Then
        result.Parameters.AddRange(parameters)
      End If

      Return result
    End Function

    Public Overrides Function CreateBranchInstruction(ByVal branchCode As InstructionCode, ByVal comment As String, ByVal destinationInstruction As Instruction) As Instruction
      Dim result As BacnetInstruction = CType(BacnetCompilation.GetInstruction(branchCode), BacnetInstruction)

      result.Comment = comment
      ' The branch target is stored as an instruction, not an address. BacnetBranchParameter
      ' resolves it to an address later.
      result.Parameters.Add(New BacnetBranchParameter(destinationInstruction))

      Return result
    End Function

    Public Overrides Function CreateDataParameter(ByVal value As Double) As LiteralParameter
      Return New BacnetDataParameter(value)
    End Function

    Public Overrides Function CreateStackPointerParameter(ByVal value As Integer) As LiteralParameter
      ' Stack offsets are encoded as one-byte literals, while data values use four bytes.
      Return New LiteralParameter(CDbl(value), 1)
    End Function

    Public Overrides Function CreateCollectionIndexParameter(ByVal collection As IEnumerable, ByVal element As Object) As CollectionIndexParameter
      Return New CollectionIndexParameter(collection, element, 1)
    End Function

    Protected Overrides Function CreateCompositeBlockCodeCompiler() As StackBasedCompositeBlockCodeCompiler
      ' Nested composite blocks get another composite compiler for the same platform.
      Return New BacnetCompositeBlockCodeCompiler(CType(Platform, BacnetPlatform))
    End Function

    Protected Overrides Function CreateCompilationOutput(ByVal document As Gpl.Model.IDrawingDocument) As StackBasedOutput
      ' Unlike the project compiler, the composite output is created with no project compiler
      ' attached.
      Return New BacnetOutput(document, Nothing)
    End Function

  End Class

  ''' <summary>
  ''' Collects the BACnet instructions and byte code for one document, and reserves the header that
  ''' the project compiler fills in later.
  ''' </summary>
  Public Class BacnetOutput
    Inherits StackBasedOutput

    ''' <summary>
    ''' The size is the end address of the last instruction. For example, a last instruction at
    ''' address 40 with a total size of 5 gives 45. An empty output gives 0.
    ''' </summary>
    Public Overrides ReadOnly Property TotalCodeSize() As Integer
      Get
        Dim lastInstruction As BacnetInstruction = CType(LastCodeInstruction, BacnetInstruction)
        If Not lastInstruction Is Nothing Then
          Return lastInstruction.Address + lastInstruction.TotalInstructionSize
        Else
          Return 0
        End If
      End Get
    End Property

    Public Sub New(ByVal document As IDrawingDocument, ByVal projectCompiler As IProjectCompiler)
      MyBase.New(document, projectCompiler)
    End Sub

    Public Overrides Sub AddDebugPoint(ByVal output As Shapes.Blocks.IOutputPort)
      ' At most one debug point is added for each output port.
      If Not ContainsDebugPoint(output) Then
        Dim instruction As New BacnetInstruction(BacnetInstructionCode.AccumulateDebugValue)
        AddCodeInstruction(instruction)

        ' The debug point keeps a reference to the AccumulateDebugValue instruction that was just
        ' added, tying the port to that place in the code.
        DebugPoints.Add(output, New Debug.Bacnet.BacnetDebugPoint(output.Block, output, instruction))
      End If
    End Sub

    Public Overrides Sub BeginCompilation()

      MyBase.BeginCompilation()
      'Add the header
      Dim header(5) As Byte
      ' header(5) has six zero bytes, which matches CodeStartPosition. The bytes are placeholders
      ' until AddTotalAndCRC writes the real header values.
      ByteCodeDuringCompilation.Write(header, 0, header.Length)

    End Sub

    ''' <summary>
    ''' Uses the final ByteCode when it exists, otherwise the stream still being written. When
    ''' includeHeader is False, 4 is subtracted from the total.
    ''' </summary>
    Public Function GetCompiledCodeSize(ByVal includeHeader As Boolean) As Integer
      Dim total As Integer

      If Not ByteCode Is Nothing Then
        total = ByteCode.Length
      ElseIf Not ByteCodeDuringCompilation Is Nothing Then
        total = CType(ByteCodeDuringCompilation.Length, Integer)
      End If

      If Not includeHeader Then
        total -= 4
      End If

      Return total
    End Function
  End Class

  ''' <summary>
  ''' Top-level BACnet compiler. It takes its memory limits from the device template and finishes
  ''' the byte code by filling the header.
  ''' </summary>
  Public Class BacnetProjectCodeCompiler
    Inherits StackBasedProjectCodeCompiler

    ' *****************************************
    ' * Constants indicating header's content.
    ' * 
    ' *     1. CRC of all the code: 2 bytes
    ' *     2. Indicate the device runtime version: 2 bytes
    ' *     3. Total code size (including header): 2 bytes, code address starts after
    ' *
    Public Const CRCPosition As Integer = 0
    ''' <summary>
    ''' The header is the CRC at bytes 0-1, the runtime version at 2-3 and the code length at 4-5,
    ''' with code starting at 6 (2 + 2 + 2).
    ''' </summary>
    Public Const CRCSize As Integer = 2
    Public Const DeviceRuntimeVersionPosition As Integer = 2
    Public Const DeviceRuntimeVersionSize As Integer = 2
    Public Const CodeLengthPosition As Integer = 4
    Public Const CodeLengthSize As Integer = 2
    Public Const CodeStartPosition As Integer = 6

    ' *****************************************

    Public Const CodeAddressingOffset As Integer = 0

    ''' <summary>
    ''' Written into the header at DeviceRuntimeVersionPosition as a two-byte big-endian value.
    ''' </summary>
    Public Const DeviceRuntimeVersion As Integer = 5

    Public Overrides ReadOnly Property MaximumRamSize() As Integer
      Get
        ' The RAM limit is the device template's maximum quantity of the "GfxStackElements"
        ' component.
        Return CType(Platform, BacnetPlatform).DeviceTemplate.GetComponentMaximumQuantity("GfxStackElements")
      End Get
    End Property

    Public Overrides ReadOnly Property MaximumCodeSize() As Integer
      Get
        Dim compiledCodeRange As Platforms.Common.DeviceTemplates.MemoryMapEntry

        compiledCodeRange = CType(CType(Platform, BacnetPlatform).DeviceTemplate.GetComponent(GetType(Platforms.Common.DeviceTemplates.MemoryMapComponent)), Platforms.Common.DeviceTemplates.MemoryMapComponent).GetEntry("CompiledCode")

        ' Header bytes come out of the code budget. For example, a CompiledCode entry of 4096
        ' bytes allows 4090 bytes of code.
        Return compiledCodeRange.TotalLength - CodeStartPosition
      End Get
    End Property

    Public Overrides ReadOnly Property AddressSize() As Integer
      Get
        ' Matches the four-byte size of BacnetBranchParameter.
        Return 4
      End Get
    End Property

    Public Sub New(ByVal platform As BacnetPlatform)
      MyBase.New(platform)

      Initialize()
    End Sub

    Private Sub Initialize()
      Dim compilation As New BacnetCompilation(Me)

      ' The same registration loop as the composite compiler, so both compilers dispatch blocks to
      ' the same callbacks.
      For Each entry As KeyValuePair(Of Type, BlockCompilationCallback) In compilation.GetCompilationMethods()
        RegisterCompilationMethod(entry.Key, entry.Value)
      Next entry

      For Each entry As KeyValuePair(Of Type, BlockConnectionVerificationCallback) In compilation.GetConnectionVerificationMethods()
        RegisterConnectionVerificationMethod(entry.Key, entry.Value)
      Next entry
    End Sub

    Protected Overrides Function CreateStack() As Stack
      Return New BacnetStack(Me)
    End Function

    Public Overrides Function CreateInstruction(ByVal code As InstructionCode, ByVal comment As String, ByVal ParamArray parameters() As InstructionParameter) As Instruction
      Dim result As BacnetInstruction = CType(BacnetCompilation.GetInstruction(code), BacnetInstruction)

      result.Comment = comment
      If parameters IsNot Nothing Then
        result.Parameters.AddRange(parameters)
      End If

      Return result
    End Function

    Public Overrides Function CreateBranchInstruction(ByVal branchCode As InstructionCode, ByVal comment As String, ByVal destinationInstruction As Instruction) As Instruction
      Dim result As BacnetInstruction = CType(BacnetCompilation.GetInstruction(branchCode), BacnetInstruction)

      result.Comment = comment
      result.Parameters.Add(New BacnetBranchParameter(destinationInstruction))

      Return result
    End Function

    Public Overrides Function CreateDataParameter(ByVal value As Double) As LiteralParameter
      Return New BacnetDataParameter(value)
    End Function

    Public Overrides Function CreateStackPointerParameter(ByVal value As Integer) As LiteralParameter
      Return New LiteralParameter(CDbl(value), 1)
    End Function

    Public Overrides Function CreateCollectionIndexParameter(ByVal collection As IEnumerable, ByVal element As Object) As CollectionIndexParameter
      Return New CollectionIndexParameter(collection, element, 1)
    End Function

    Protected Overrides Function CreateCompositeBlockCodeCompiler() As StackBasedCompositeBlockCodeCompiler
      Return New BacnetCompositeBlockCodeCompiler(CType(Platform, BacnetPlatform))
    End Function

    Protected Overrides Function CreateCompilationOutput(ByVal document As Gpl.Model.IDrawingDocument) As StackBasedOutput
      ' Unlike the composite compiler, this output receives the project compiler itself.
      Return New BacnetOutput(document, Me)
    End Function

    Protected Overrides Sub GenerateRestartInstruction(ByVal intoOutput As StackBasedOutput)
      ' A branch needs a target, so an empty program gets a NOP as its first instruction.
      If intoOutput.FirstCodeInstruction Is Nothing Then
        intoOutput.AddCodeInstruction(CreateInstruction(InstructionCode.NoOperation, "Nothing to do, so place a NOP to allow the restart instruction to jump somewhere."))
      End If

      Dim restart As Instruction
      ' The restart branches back to whatever instruction is first, after the NOP check above.
      restart = New BacnetInstruction(BacnetInstructionCode.BranchToStart, "Restart the program", New BacnetBranchParameter(intoOutput.FirstCodeInstruction))
      restart.IsRestartInstruction = True

      intoOutput.AddCodeInstruction(restart)
    End Sub

    Protected Overrides Sub OnCodeGenerationDone()
      ' Add the total length and the CRC16
      AddTotalAndCRC()
    End Sub

    ''' <summary>
    ''' Fills the reserved header. The order matters because the CRC range starts at
    ''' CodeLengthPosition, so the length bytes must be in place before the CRC is computed.
    ''' </summary>
    Private Sub AddTotalAndCRC()
      ' Add the total length and the checksum

      Dim crc16 As New CRC16
      Dim total As Integer
      Dim temp() As Byte

      ' First, get the total length of the code
      total = CType(Output, BacnetOutput).GetCompiledCodeSize(False)

      ' Insert the total length
      temp = Braretix.Shared.Tools.BinaryConverter.GetBytes(total, 2, Braretix.Shared.Tools.Endianness.BigEndian)
      ' The length is written as two big-endian bytes. For example, 300 becomes 0x01 0x2C.
      Output.InsertByteCodeValues(CodeLengthPosition, temp)

      ' Create a temp buffer to evaluate the CRC16
      ReDim temp(total - 1)
      ' Takes total bytes starting at CodeLengthPosition, so the length field is covered by the
      ' CRC.
      Array.Copy(Output.ByteCodeDuringCompilation.ToArray(), CodeLengthPosition, temp, 0, total)

      ' Calculate the CRC16
      temp = Braretix.Shared.Tools.BinaryConverter.GetBytes(CUShort(crc16.GetBufferCrc(temp)), 2, Braretix.Shared.Tools.Endianness.BigEndian)
      Output.InsertByteCodeValues(CRCPosition, temp)

      ' The device runtime version
      temp = Braretix.Shared.Tools.BinaryConverter.GetBytes(DeviceRuntimeVersion, 2, Braretix.Shared.Tools.Endianness.BigEndian)
      ' The version bytes lie before CodeLengthPosition, so they are outside the CRC range and can
      ' be written last.
      Output.InsertByteCodeValues(DeviceRuntimeVersionPosition, temp)
    End Sub

  End Class

  Public Class BacnetStack
    Inherits Gpl.Model.Compilation.StackBased.Stack

    Public Sub New(ByVal compiler As StackBasedCodeCompiler)
      MyBase.New(compiler)
    End Sub

    ''' <summary>
    ''' Emits a Conversion instruction with the stack offset, the multiplier and the offset as
    ''' parameters. For index 0, Mul 0.1 and Offset 0, the comment reads "Apply conversion on index
    ''' 0, Mul=0.1, Offset=0".
    ''' </summary>
    Protected Overrides Sub ConvertValueAtIndex(ByVal index As Integer, ByVal multiplier As Single, ByVal offset As Single, ByVal isOutput As Boolean)
      Dim instruction As New BacnetInstruction(BacnetInstructionCode.Conversion)
      instruction.Comment = String.Format("Apply conversion on index {0}, Mul={1}, Offset={2}", index, multiplier, offset)

      instruction.Parameters.Add(Compiler.CreateStackPointerParameter(index))
      instruction.Parameters.Add(New BacnetDataParameter(multiplier))
      instruction.Parameters.Add(New BacnetDataParameter(offset))

      ' For an output whose last instruction is a Move, the conversion goes just before that Move,
      ' so the value is converted before it is moved into place.
      If isOutput AndAlso Output.LastCodeInstruction.Code = BacnetInstructionCode.Move Then
        Output.CodeInstructions.Insert(Output.CodeInstructions.Count - 1, instruction)
      Else
        Output.AddCodeInstruction(instruction)
      End If
    End Sub

  End Class

  Public Class BacnetDataParameter
    Inherits Gpl.Model.Compilation.StackBased.LiteralParameter

    Public Sub New(ByVal value As Double)
      ' Data literals take four bytes in the encoded instruction.
      MyBase.New(value, 4)
    End Sub
  End Class

  Public Class BacnetBranchParameter
    Inherits Gpl.Model.Compilation.StackBased.BranchParameter

    Public Overrides ReadOnly Property Value() As Double
      Get
        ' The address is read from the target instruction each time Value is read, so it reflects
        ' that instruction's current Address.
        Return CType(Instruction, BacnetInstruction).Address
      End Get
    End Property

    Public Overrides ReadOnly Property Size() As Integer
      Get
        Return 4
      End Get
    End Property

    Public Sub New(ByVal instruction As Gpl.Model.Compilation.StackBased.Instruction)
      MyBase.New(instruction)
    End Sub

  End Class

End Namespace
