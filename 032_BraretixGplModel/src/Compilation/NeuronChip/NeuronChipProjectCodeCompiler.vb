' Turns a stack-based project into byte code for a device whose code sits in 4096-byte pages,
' starting at page 2. The constructor registers the block compilers supplied by
' NeuronChipCompilation, and the factory overrides build instructions and literal parameters in
' this target's sizes. AssignAddresses then lays the instructions out page by page, adding a jump
' and NOP padding wherever an instruction would cross a page end. The listing and the header (code
' length, CRC, runtime version) are written afterwards. Branch parameters read their target's page
' and address when they are read, so they only hold real values once AssignAddresses has run.
Imports Braretix.Gpl.Model.Compilation.StackBased
Imports Braretix.Shared.Tools

Namespace Compilation.NeuronChip

Public Class NeuronChipProjectCodeCompiler
    Inherits StackBasedProjectCodeCompiler

    Public Const PageSize As Integer = 4096
    Public Const FirstCodePageIndex As Integer = 2
    ''' <summary>
    ''' Three pages minus the 6 header bytes: 3 * 4096 - 6 = 12282 bytes of code.
    ''' </summary>
    Public Const CompiledCodeTotalSize As Integer = 3 * PageSize - 6
    Public Const CompiledCodePageCount As Integer = 3
    Public Const StackSize As Integer = 200

    ''' <summary>
    ''' Header at the start of the first code page: CRC in bytes 0-1, runtime version in 2-3, code
    ''' length in 4-5, so code starts at byte 6.
    ''' </summary>
    Public Const CRCPosition As Integer = 0
    Public Const CRCSize As Integer = 2
    Public Const DeviceRuntimeVersionPosition As Integer = CRCPosition + CRCSize
    Public Const DeviceRuntimeVersionSize As Integer = 2
    Public Const CodeLengthPosition As Integer = DeviceRuntimeVersionPosition + DeviceRuntimeVersionSize
    Public Const CodeLengthSize As Integer = 2
    Public Const CodeStartPosition As Integer = CodeLengthPosition + CodeLengthSize

    Public Const DeviceRuntimeVersion As Integer = 5

    Public Overrides ReadOnly Property MaximumRamSize As Integer
        Get
            ' The only RAM counted is the 200-byte stack.
            Return StackSize
        End Get
    End Property
    Public Overrides ReadOnly Property MaximumCodeSize As Integer
        Get
            Return CompiledCodeTotalSize
        End Get
    End Property
    Public Overrides ReadOnly Property AddressSize As Integer
        Get
            Return 2 ' Actually 4096 bytes, but we use 2 bytes for all addresses computation.
        End Get
    End Property

    Public Overrides ReadOnly Property EnableDebugPointOptimization As Boolean
        Get
            Return False
        End Get
    End Property

    Sub New(platform As Platforms.NeuronChip.NeuronChipPlatform)
        MyBase.New(platform)

        ' Handlers are registered here, before any compilation, so that every block type
        ' NeuronChipCompilation knows about can be found later.
        InitializeCompilationMethods()
    End Sub
    Private Sub InitializeCompilationMethods()
        Dim compilationMethods As NeuronChipCompilation = New NeuronChipCompilation(Me)

        For Each method As KeyValuePair(Of Type, BlockCompilationCallback) In compilationMethods.GetCompilationMethods
            RegisterCompilationMethod(method.Key, method.Value)
        Next
    End Sub

    Public Overrides Function CreateInstruction(code As InstructionCode, comment As String, ParamArray parameters() As InstructionParameter) As Instruction
        ' The opcode comes from NeuronChipCompilation. Parameters are added only when the array is
        ' not Nothing, so passing Nothing explicitly gives an instruction with no parameters.
        Dim instruction As NeuronChipInstruction = CType(NeuronChipCompilation.GetInstruction(code), NeuronChipInstruction)

        instruction.Comment = comment
        If parameters IsNot Nothing Then
            instruction.Parameters.AddRange(parameters)
        End If

        Return instruction
    End Function

    Public Overrides Function CreateBranchInstruction(branchCode As InstructionCode, comment As String, destinationInstruction As Instruction) As Instruction
        Dim instruction As NeuronChipInstruction = CType(NeuronChipCompilation.GetInstruction(branchCode), NeuronChipInstruction)

        instruction.Comment = comment
        ' Page goes first (1 byte), then address (2 bytes). Both only point at the destination and
        ' resolve once addresses are assigned.
        instruction.Parameters.Add(New NeuronChipBranchParameter(destinationInstruction, InstructionReferenceType.Page))
        instruction.Parameters.Add(New NeuronChipBranchParameter(destinationInstruction, InstructionReferenceType.Address))

        Return instruction
    End Function

    Public Overrides Function CreateDataParameter(value As Double) As LiteralParameter
        ' Data is stored as a 3-byte fixed-point literal scaled by 100, so 12.34 becomes 1234.
        Return New LiteralParameter((value * 100), 3)
    End Function
    Public Overrides Function CreateStackPointerParameter(value As Integer) As LiteralParameter
        ' Stack pointer offsets fit in 1 byte, which matches StackSize being 200.
        Return New LiteralParameter(value, 1)
    End Function
    Public Overrides Function CreateCollectionIndexParameter(collection As System.Collections.IEnumerable, element As Object) As CollectionIndexParameter
        Return New CollectionIndexParameter(collection, element, 1)
    End Function

    Protected Overrides Function CreateStack() As Stack
        Return New Stack(Me)
    End Function
    Protected Overrides Function CreateCompositeBlockCodeCompiler() As StackBasedCompositeBlockCodeCompiler
        Return New NeuronChipCompositeBlockCodeCompiler(CType(Platform, Platforms.NeuronChip.NeuronChipPlatform))
    End Function

    Protected Overrides Sub GenerateRestartInstruction(intoOutput As StackBasedOutput)
        ' An empty program would leave the restart branch without a target, so a NOP is added to
        ' give it one.
        If intoOutput.FirstCodeInstruction Is Nothing Then
            intoOutput.AddCodeInstruction(CreateInstruction(InstructionCode.NoOperation, "Nothing to do, so place a NOP to allow the restart instruction to jump somewhere."))
        End If

        ' The branch back to the first code instruction makes the program loop; it skips the
        ' initialization instructions.
        Dim restart As Instruction = CreateBranchInstruction(InstructionCode.Branch, "Restart the program", intoOutput.FirstCodeInstruction)
        restart.IsRestartInstruction = True
        intoOutput.AddCodeInstruction(restart)
    End Sub

    Protected Overrides Function CreateCompilationOutput(document As IDrawingDocument) As StackBasedOutput
        Return New NeuronChipOutput(document, Me)
    End Function


    Protected Overrides Sub AssignAddresses()
        Const RuntimeDataSize As Integer = 6 ' Total offset of 2 CRC bytes, 2 RUNTIME version bytes and 2 CODE SIZE bytes.  
        ' Addressing starts after the 6 header bytes, the same offset as CodeStartPosition.
        Dim currentAddress As Integer = RuntimeDataSize
        Dim currentPage As Integer = FirstCodePageIndex

        ' Init instructions are placed first. currentAddress and currentPage are passed ByRef, so
        ' the code section continues exactly where the init section ended.
        AssignAddressesForInstructionsSet(currentAddress, currentPage, Output.InitInstructions)
        AssignAddressesForInstructionsSet(currentAddress, currentPage, Output.CodeInstructions)
    End Sub
    ''' <summary>
    ''' Loops by index rather than For Each because it inserts instructions into the list while
    ''' walking it. Intermediate-language-only entries get no address and take no space.
    ''' </summary>
    Private Sub AssignAddressesForInstructionsSet(ByRef currentAddress As Integer, ByRef currentPage As Integer, instructions As List(Of Instruction))
        Const PageBranchSize As Integer = 4 ' (1 byte sStack + 1 byte NOP + 2 byte address)
        Dim index As Integer

        While index < instructions.Count
            Dim instruction As Instruction = instructions(index)
            If instruction.IntermediateLanguageOnly Then
                index += 1
                Continue While
            End If

            ' An instruction must leave room for a 4-byte page jump at the end of the page.
            ' Example: at address 4090 an instruction of size 3 reaches 4093, which is more than
            ' 4092, so the jump goes at 4090 and the instruction moves to the next page.
            If currentAddress + CType(instruction, NeuronChipInstruction).TotalInstructionSize > PageSize - PageBranchSize Then
                ' Need to insert a page branch.
                Dim branch As New NeuronChipInstruction(NeuronChipInstructionCode.Branch, "Jump to next page", New InstructionParameter() {New NeuronChipBranchParameter(instruction, InstructionReferenceType.Page), New NeuronChipBranchParameter(instruction, InstructionReferenceType.Address)})

                ' Assign the addressing information to the branch instruction, then insert it before the current instruction.
                branch.Address = currentAddress
                branch.Page = currentPage
                ' Inserting at index pushes the current instruction one slot down, and the
                ' increment keeps index pointing at it.
                instructions.Insert(index, branch)
                currentAddress += branch.TotalInstructionSize
                index += 1

                ' Now fill the end of the page with NOP instructions.
                For offset As Integer = 0 To (PageSize - currentAddress - 1)
                    Dim nop As New NeuronChipInstruction(NeuronChipInstructionCode.NoOperation, "Do nothing up to the end of the page", New InstructionParameter() {})

                    instructions.Insert(index, nop)
                    nop.Address = currentAddress
                    nop.Page = currentPage
                    currentAddress += nop.TotalInstructionSize
                    index += 1
                Next

                currentPage += 1
                ' Later pages have no header, so their addresses restart at 0.
                currentAddress = 0
            End If

            ' Finally assign the addressing information to the current instruction.
            CType(instruction, NeuronChipInstruction).Address = currentAddress
            CType(instruction, NeuronChipInstruction).Page = currentPage
            currentAddress += CType(instruction, NeuronChipInstruction).TotalInstructionSize
            index += 1
        End While
    End Sub

    Protected Overrides Sub GenerateIntermediateCode()
        Dim currentPage As Integer = FirstCodePageIndex
        ' Starts at 0 and carries from the init section into the code section, so the column shows
        ' the running stack depth.
        Dim currentStackCount As Integer

        CType(Output, NeuronChipOutput).AppendIntermediateCodeLine("PAGE ADDRESS STACK   INSTRUCTION CODE PARAMETER1 PARAMETER2")
        CType(Output, NeuronChipOutput).AppendIntermediateCodeLine("---- ------- -----   ----------- ---- ---------- ----------")

        ' The init separator is printed only when an init section exists.
        If Output.InitInstructions.Count > 0 Then
            For Each instruction As Instruction In Output.InitInstructions
                GenerateIntermediateCodeForInstruction(instruction, currentPage, currentStackCount)
            Next

            CType(Output, NeuronChipOutput).AppendIntermediateCodeLine("---- End of initialization section ----")
            CType(Output, NeuronChipOutput).AppendIntermediateCodeLine()
        End If

        For Each instruction As Instruction In Output.CodeInstructions
            GenerateIntermediateCodeForInstruction(instruction, currentPage, currentStackCount)
        Next
    End Sub
    Private Sub GenerateIntermediateCodeForInstruction(theInstruction As Instruction, ByRef currentPage As Integer, ByRef currentStackCount As Integer)
        ' Comment entries print as they are, with no address, and leave the stack count unchanged.
        If TypeOf theInstruction Is CommentInstruction Then
            CType(Output, NeuronChipOutput).AppendIntermediateCodeLine(theInstruction.Comment)
            Exit Sub
        End If

        Dim instruction As NeuronChipInstruction = CType(theInstruction, NeuronChipInstruction)

        ' A page change prints a trailer for the page just finished; the first listed page prints
        ' no header.
        If instruction.Page <> currentPage Then
            CType(Output, NeuronChipOutput).AppendIntermediateCodeLine()
            CType(Output, NeuronChipOutput).AppendIntermediateCodeLine("---- End of Page #" & currentPage & " ----")
            CType(Output, NeuronChipOutput).AppendIntermediateCodeLine()
            currentPage = instruction.Page
        End If

        Dim text As String = String.Empty

        ' Page is printed as two hex digits right-aligned in 4 columns, so page 2 gives "  02".
        text &= Convert.ToString(instruction.Page, 16).ToUpper.PadLeft(2, "0"c).PadLeft(4)
        text &= " "
        ' Address is printed as four hex digits in 7 columns, so 4090 gives "   0FFA".
        text &= Convert.ToString(instruction.Address, 16).ToUpper.PadLeft(4, "0"c).PadLeft(7)
        text &= " "
        ' Shows the stack depth before this instruction runs, because the count is updated only
        ' after the line is written.
        text &= currentStackCount.ToString.PadLeft(2, "0"c).PadLeft(5)
        text &= "   "
        text &= instruction.GetInstructionText.PadRight(11)
        text &= " "
        text &= "0x" & Convert.ToString(instruction.Code, 16).ToUpper.PadLeft(2, "0"c)
        For Each param As InstructionParameter In instruction.Parameters
            text &= " "
            text &= instruction.GetParameterStringValue(param).PadLeft(10)
        Next

        If Not String.IsNullOrEmpty(instruction.Comment) Then
            ' Comments start at column 62 whatever the length of the parameters.
            text = text.PadRight(62)
            text &= "// "
            text &= instruction.Comment
        End If

        CType(Output, NeuronChipOutput).AppendIntermediateCode(text)
        CType(Output, NeuronChipOutput).AppendIntermediateCodeLine()
        currentStackCount += instruction.GetInstructionStackModifierCount
    End Sub

    Protected Overrides Sub OnCodeGenerationDone()
        AddTotalAndCRC()
    End Sub

    Private Sub AddTotalAndCRC()
        Dim crc As New CRC16
        Dim compiledCodeSize As Integer = CType(Output, NeuronChipOutput).GetCompiledCodeSize(False)
        Dim buffer() As Byte

        ' Code length is stored as 2 little-endian bytes at offset 4.
        buffer = BinaryConverter.GetBytes(compiledCodeSize, 2, Endianness.LittleEndian)
        Output.InsertByteCodeValues(CodeLengthPosition, buffer)

        ReDim buffer(compiledCodeSize - 1)
        ' The CRC covers compiledCodeSize bytes starting at the length field, so the length is
        ' included but the CRC and version bytes in front of it are not.
        Array.Copy(Output.ByteCodeDuringCompilation.ToArray, CodeLengthPosition, buffer, 0, compiledCodeSize)

        buffer = BinaryConverter.GetBytes(CUShort(crc.GetBufferCrc(buffer)), 2, Endianness.LittleEndian)
        Output.InsertByteCodeValues(CRCPosition, buffer)

        ' The version is written last. Its bytes lie before the checksummed range, so it does not
        ' affect the CRC.
        buffer = BinaryConverter.GetBytes(DeviceRuntimeVersion, DeviceRuntimeVersionSize, Endianness.LittleEndian)
        Output.InsertByteCodeValues(DeviceRuntimeVersionPosition, buffer)
    End Sub

End Class

''' <summary>
''' Branch operand that refers to a target instruction instead of holding a fixed number. Each jump
''' uses two of these, one for the page and one for the address.
''' </summary>
Public Class NeuronChipBranchParameter
    Inherits BranchParameter

    Private m_ReferenceType As InstructionReferenceType

    ''' <summary>
    ''' Read on demand, so the value reflects whatever page or address AssignAddresses last gave the
    ''' target. Before that it is the instruction's unassigned value.
    ''' </summary>
    Public Overrides ReadOnly Property Value As Double
        Get
            If m_ReferenceType = InstructionReferenceType.Address Then
                Return CType(Instruction, NeuronChipInstruction).Address
            Else
                Return CType(Instruction, NeuronChipInstruction).Page
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property Size As Integer
        Get
            ' An address needs 2 bytes to cover 0-4095 in a page. A page index takes 1 byte.
            Return If(m_ReferenceType = InstructionReferenceType.Address, 2, 1)
        End Get
    End Property

    Public Sub New(instruction As Instruction, referenceType As InstructionReferenceType)
        MyBase.New(instruction)

        m_ReferenceType = referenceType
    End Sub
End Class

End Namespace
