' Adapts the stack-based composite block compiler to the Neuron Chip platform. The constructor
' registers the block compilation callbacks supplied by NeuronChipCompilation. The factory
' overrides then build platform instructions, literal parameters, stacks, outputs and nested
' compilers. Each instruction is obtained from NeuronChipCompilation.GetInstruction and given its
' comment and parameters here.
Imports Braretix.Gpl.Model.Compilation.StackBased
Imports Braretix.Gpl.Model.Platforms.NeuronChip

Namespace Compilation.NeuronChip
    Public Class NeuronChipCompositeBlockCodeCompiler
        Inherits StackBasedCompositeBlockCodeCompiler

        Public Overrides ReadOnly Property EnableDebugPointOptimization As Boolean
            Get
                Return False
            End Get
        End Property

        Public Sub New(ByVal platform As NeuronChipPlatform)
            MyBase.New(platform)

            Me.InitializeCompilationMethods()
        End Sub

        Private Sub InitializeCompilationMethods()
            Dim comp As New NeuronChipCompilation(Me)

            For Each kv As KeyValuePair(Of System.Type, BlockCompilationCallback) In comp.GetCompilationMethods
                RegisterCompilationMethod(kv.Key, kv.Value)
            Next
        End Sub

        Protected Overrides Function CreateStack() As Stack
            Return New Stack(Me)
        End Function

        Public Overrides Function CreateInstruction(ByVal code As InstructionCode, ByVal comment As String, ByVal ParamArray parameters() As InstructionParameter) As Instruction
            ' CType throws InvalidCastException if GetInstruction returns an instruction that is
            ' not a NeuronChipInstruction.
            Dim instruction As NeuronChipInstruction = CType(NeuronChipCompilation.GetInstruction(code), NeuronChipInstruction)

            instruction.Comment = comment

            ' A ParamArray is Nothing only when a caller passes Nothing explicitly, and then no
            ' parameters are added.
            If parameters IsNot Nothing Then
                instruction.Parameters.AddRange(parameters)
            End If

            Return instruction
        End Function

        Public Overrides Function CreateBranchInstruction(ByVal branchCode As InstructionCode, ByVal comment As String, ByVal destinationInstruction As Instruction) As Instruction
            Dim instruction As NeuronChipInstruction = CType(NeuronChipCompilation.GetInstruction(branchCode), NeuronChipInstruction)
            instruction.Comment = comment

            ' The destination is referenced twice, by page first and by address second, and
            ' Parameters keeps that order.
            instruction.Parameters.Add(New NeuronChipBranchParameter(destinationInstruction, InstructionReferenceType.Page))
            instruction.Parameters.Add(New NeuronChipBranchParameter(destinationInstruction, InstructionReferenceType.Address))

            Return instruction
        End Function

        Public Overrides Function CreateDataParameter(ByVal value As Double) As LiteralParameter
            ' Values are scaled by 100 into a literal NeuronChipDataSize bytes wide, so 21.5
            ' becomes 2150.
            Return New LiteralParameter(value * 100, NeuronChipInstruction.NeuronChipDataSize)
        End Function

        Public Overrides Function CreateStackPointerParameter(ByVal value As Integer) As LiteralParameter
            Return New LiteralParameter(value, NeuronChipInstruction.NeuronChipStackPointerSize)
        End Function

        Public Overrides Function CreateCollectionIndexParameter(ByVal collection As System.Collections.IEnumerable, ByVal element As Object) As CollectionIndexParameter
            Return New CollectionIndexParameter(collection, element, 1)
        End Function

        Protected Overrides Function CreateCompositeBlockCodeCompiler() As StackBasedCompositeBlockCodeCompiler
            ' Nested composite blocks get a new compiler of this type on the same platform, and
            ' its constructor registers the callbacks again.
            Return New NeuronChipCompositeBlockCodeCompiler(CType(Me.Platform, NeuronChipPlatform))
        End Function

        Protected Overrides Function CreateCompilationOutput(ByVal document As IDrawingDocument) As StackBasedOutput
            Return New NeuronChipOutput(document, Nothing)
        End Function
    End Class
End Namespace
