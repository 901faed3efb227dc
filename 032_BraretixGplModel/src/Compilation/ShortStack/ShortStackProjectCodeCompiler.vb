' Compiles a whole project to ShortStack bytecode behind a 6-byte header. The output first writes
' zeroed header bytes, code generation appends instructions after them, a BranchToStart restart
' instruction closes the program, and OnCodeGenerationDone then fills in the code length, a CRC-16
' and the runtime version. Construction registers the generators from ShortStackCompilation, the
' factory methods produce ShortStack instruction and parameter types with their byte sizes, and
' the RAM and code limits come from the platform's device template.
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Compilation
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.ShortStack

Imports Braretix.Shared.Tools
Imports Braretix.Gpl.Model.Debug

Namespace Compilation.ShortStack
    ''' <summary>
    ''' A project code compiler for the ShortStack platform.
    ''' </summary>
    Public Class ShortStackProjectCodeCompiler
        Inherits StackBased.StackBasedProjectCodeCompiler

        ''' <summary>
        ''' Header layout: bytes 0-1 CRC, 2-3 runtime version, 4-5 code length, code from byte 6,
        ''' all little-endian.
        ''' </summary>
        Public Const CRCPosition As Integer = 0
        Public Const CRCSize As Integer = 2

        Public Const DeviceRuntimeVersionPosition As Integer = 2
        Public Const DeviceRuntimeVersionSize As Integer = 2

        Public Const CodeLengthPosition As Integer = 4
        Public Const CodeLengthSize As Integer = 2

        ''' <summary>
        ''' Equals 2 + 2 + 2 = 6, the end of the code length field; the output reserves this many
        ''' zero bytes before any code is written.
        ''' </summary>
        Public Const CodeStartPosition As Integer = DeviceRuntimeVersionPosition + DeviceRuntimeVersionSize + CodeLengthSize

        Public Const CodeAddressingOffset As Integer = 0

        ''' <summary>
        ''' Written into the version field after the CRC is computed, and the CRC range starts at
        ''' byte 4, so the version is not covered.
        ''' </summary>
        Public Const DeviceRuntimeVersion As Integer = 5

        ''' <inheritdoc/>
        Public Overrides ReadOnly Property MaximumRamSize() As Integer
            Get
                ' The RAM limit is the device template's maximum quantity of the
                ' "GfxStackElements" component.
                Return CType(Me.Platform, ShortStackPlatform).DeviceTemplate.GetComponentMaximumQuantity("GfxStackElements")
            End Get
        End Property


        ''' <inheritdoc/>
        Public Overrides ReadOnly Property MaximumCodeSize() As Integer
            Get
                ' The code limit is the length of the "CompiledCode" memory map entry less the 6
                ' header bytes; an entry of 1024 bytes allows 1018 bytes of code.
                Return CType(CType(Me.Platform, ShortStackPlatform).DeviceTemplate.GetComponent(GetType(Platforms.Common.DeviceTemplates.MemoryMapComponent)), Platforms.Common.DeviceTemplates.MemoryMapComponent).GetEntry("CompiledCode").TotalLength - ShortStackProjectCodeCompiler.CodeStartPosition
            End Get
        End Property


        ''' <inheritdoc/>
        Public Overrides ReadOnly Property AddressSize() As Integer
            Get
                Return ShortStackInstruction.ShortStackAddressSize
            End Get
        End Property

#Region "Constructors"

        ''' <summary>
        ''' Initializes a new <see cref="ShortStackProjectCodeCompiler"/>.
        ''' </summary>
        ''' <param name="platform">A <see cref="ShortStackPlatform"/>.</param>
        Public Sub New(ByVal platform As ShortStackPlatform)
            MyBase.New(platform)

            ' The registries are filled only after the base constructor has returned.
            Me.Initialize()
        End Sub


        Private Sub Initialize()
            Dim compilation As New ShortStackCompilation(Me)

            For Each keyValue In compilation.GetCompilationMethods()
                Me.RegisterCompilationMethod(keyValue.Key, keyValue.Value)
            Next keyValue

            For Each keyValue In compilation.GetConnectionVerificationMethods()
                Me.RegisterConnectionVerificationMethod(keyValue.Key, keyValue.Value)
            Next keyValue
        End Sub

#End Region


        Protected Overrides Function CreateStack() As StackBased.Stack
            Return New ShortStackStack(Me)
        End Function


        Public Overrides Function CreateInstruction(ByVal code As StackBased.InstructionCode, ByVal comment As String, ByVal ParamArray parameters() As StackBased.InstructionParameter) As StackBased.Instruction
            Dim newInstruction As ShortStackInstruction = DirectCast(ShortStackCompilation.GetInstruction(code), ShortStackInstruction)

            newInstruction.Comment = comment

            If (parameters IsNot Nothing) Then
                newInstruction.Parameters.AddRange(parameters)
            End If

            Return newInstruction
        End Function


        Public Overrides Function CreateBranchInstruction(ByVal branchCode As StackBased.InstructionCode, ByVal comment As String, ByVal destinationInstruction As StackBased.Instruction) As StackBased.Instruction
            Dim newInstruction As ShortStackInstruction = DirectCast(ShortStackCompilation.GetInstruction(branchCode), ShortStackInstruction)

            newInstruction.Comment = comment
            newInstruction.Parameters.Add(New ShortStackBranchParameter(destinationInstruction))

            Return newInstruction
        End Function


        Public Overrides Function CreateDataParameter(ByVal value As Double) As StackBased.LiteralParameter
            Return New ShortStackDataParameter(value)
        End Function


        Public Overrides Function CreateStackPointerParameter(ByVal value As Integer) As StackBased.LiteralParameter
            Return New StackBased.LiteralParameter(value, ShortStackInstruction.ShortStackStackPointerSize)
        End Function


        Public Overrides Function CreateCollectionIndexParameter(ByVal collection As System.Collections.IEnumerable, ByVal element As Object) As StackBased.CollectionIndexParameter
            Return New StackBased.CollectionIndexParameter(collection, element, ShortStackInstruction.ShortStackStackPointerSize)
        End Function


        Protected Overrides Function CreateCompositeBlockCodeCompiler() As StackBased.StackBasedCompositeBlockCodeCompiler
            Return New ShortStackCompositeBlockCodeCompiler(CType(Me.Platform, ShortStackPlatform))
        End Function


        Protected Overrides Function CreateCompilationOutput(ByVal document As IDrawingDocument) As StackBased.StackBasedOutput
            ' Unlike the composite compiler's output, this output is tied to the project compiler.
            Return New ShortStackOutput(document, Me)
        End Function


        ''' <summary>
        ''' Ends the program with a jump back to its first instruction, appended after all generated
        ''' code.
        ''' </summary>
        Protected Overrides Sub GenerateRestartInstruction(ByVal intoOutput As StackBased.StackBasedOutput)
            ' An empty program gets a NOP so the restart branch has a target; without it
            ' FirstCodeInstruction would be Nothing.
            If (intoOutput.FirstCodeInstruction Is Nothing) Then
                intoOutput.AddCodeInstruction(Me.CreateInstruction(StackBased.InstructionCode.NoOperation, "Nothing to do, so place a NOP to allow the restart instruction to jump somewhere."))
            End If

            Dim restartInstruction As StackBased.Instruction = New ShortStackInstruction(ShortStackInstructionCode.BranchToStart, "Restart the program", New ShortStackBranchParameter(intoOutput.FirstCodeInstruction))

            restartInstruction.IsRestartInstruction = True

            intoOutput.AddCodeInstruction(restartInstruction)
        End Sub


        Protected Overrides Sub OnCodeGenerationDone()
            Me.AddTotalAndCRC()
        End Sub


        ''' <summary>
        ''' Fills the header in a fixed order: the length first, because the CRC covers the length
        ''' field, then the CRC, then the version, which lies outside the CRC range.
        ''' </summary>
        Private Sub AddTotalAndCRC()
            Dim crcHolder As CRC16 = New CRC16
            ' Total bytes minus the 4 bytes of CRC and version, so the length counts its own 2
            ' bytes plus the code. Example: a 6-byte header and 100 code bytes give 106 - 4 = 102.
            Dim totalCodeSize As Integer = CType(Output, ShortStackOutput).GetCompiledCodeSize(False)
            Dim totalCodeSizeBytes As Byte() = BinaryConverter.GetBytes(totalCodeSize, ShortStackProjectCodeCompiler.CodeLengthSize, Endianness.LittleEndian)

            ' Stored as 2 bytes little-endian, so 102 becomes 66 00.
            Output.InsertByteCodeValues(ShortStackProjectCodeCompiler.CodeLengthPosition, totalCodeSizeBytes)

            Dim codeBuffer As Byte() = New Byte(totalCodeSize - 1) {}

            ' Copies from byte 4 to the end, the length field plus all code: 102 bytes in the
            ' example above.
            Array.Copy(Output.ByteCodeDuringCompilation.ToArray, ShortStackProjectCodeCompiler.CodeLengthPosition, codeBuffer, 0, totalCodeSize)

            ' The CRC16 result is narrowed to 16 bits to fit the 2-byte CRC field.
            Dim computedCrc As UShort = CUShort(crcHolder.GetBufferCrc(codeBuffer))

            ' The same byte array variable is reused for the CRC bytes and then for the version
            ' bytes.
            totalCodeSizeBytes = BinaryConverter.GetBytes(computedCrc, ShortStackProjectCodeCompiler.CRCSize, Endianness.LittleEndian)
            Output.InsertByteCodeValues(ShortStackProjectCodeCompiler.CRCPosition, totalCodeSizeBytes)

            totalCodeSizeBytes = BinaryConverter.GetBytes(ShortStackProjectCodeCompiler.DeviceRuntimeVersion, ShortStackProjectCodeCompiler.DeviceRuntimeVersionSize, Endianness.LittleEndian)
            Output.InsertByteCodeValues(ShortStackProjectCodeCompiler.DeviceRuntimeVersionPosition, totalCodeSizeBytes)
        End Sub

    End Class
End Namespace
