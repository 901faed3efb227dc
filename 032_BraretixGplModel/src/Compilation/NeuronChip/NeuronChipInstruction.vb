' Represents one Neuron Chip instruction. The base class stores the enum code as an Integer,
' parameters are encoded big-endian, and the page and in-page address combine into an absolute
' address. The constants fix the byte width of each operand kind. IsBranchInstruction lets the
' generic compiler recognise the platform's three branch codes.
Imports Braretix.Gpl.Model.Compilation.StackBased
Imports Braretix.Shared.Tools

Namespace Compilation.NeuronChip
    Public Class NeuronChipInstruction
        Inherits Instruction

        ''' <summary>
        ''' Byte widths per operand kind; the composite compiler uses NeuronChipDataSize and
        ''' NeuronChipStackPointerSize when it creates literals.
        ''' </summary>
        Public Const NeuronChipOpCodeSize As Integer = 1
        Public Const NeuronChipAddressSize As Integer = 2
        Public Const NeuronChipPageIndexSize As Integer = 1
        Public Const NeuronChipStackPointerSize As Integer = 1
        Public Const NeuronChipDataSize As Integer = 3

        Public Const NeuronChipMemoryDeviceSize As Integer = 1
        Public Const NeuronChipMemoryDeviceOffsetSize As Integer = 1


        Private m_Page As Integer


        Public ReadOnly Property AbsoluteAddress() As Integer
            Get
                ' Page 2 maps to absolute 0 and each further page adds 4096, so Page 3 with
                ' Address 16 gives 4112.
                Return (Me.Page - 2) * 4096 + Me.Address
            End Get
        End Property

        Public Property Page() As Integer
            Get
                Return m_Page
            End Get
            Set(ByVal value As Integer)
                m_Page = value
            End Set
        End Property

        Public Overrides ReadOnly Property OpCodeSize() As Integer
            Get
                Return NeuronChipOpCodeSize
            End Get
        End Property

        Protected Overrides ReadOnly Property InstructionCodeEnumType() As System.Type
            Get
                Return GetType(NeuronChipInstructionCode)
            End Get
        End Property

        Public Sub New(ByVal code As NeuronChipInstructionCode)
            MyBase.New(CType(code, Integer))
        End Sub

        Public Sub New(ByVal code As NeuronChipInstructionCode, ByVal comment As String, ByVal ParamArray parameters As InstructionParameter())
            MyBase.New(CType(code, Integer), comment, parameters)
        End Sub

        Public Sub New(ByVal code As NeuronChipInstructionCode, ByVal parameter As InstructionParameter)
            MyBase.New(CType(code, Integer), parameter)
        End Sub

        Public Overrides Function IsBranchInstruction(ByVal branchType As InstructionCode) As Boolean
            ' Only the three generic branch kinds are mapped, and any other code returns False.
            Select Case branchType
                Case InstructionCode.Branch
                    Return (Me.Code = NeuronChipInstructionCode.Branch)
                Case InstructionCode.BranchZero
                    Return (Me.Code = NeuronChipInstructionCode.BranchZero)
                Case InstructionCode.BranchNotZero
                    Return (Me.Code = NeuronChipInstructionCode.BranchNotZero)
                Case Else
                    Return False
            End Select
        End Function

        Public Overrides Function GetParameterBytes(ByVal parameter As InstructionParameter) As Byte()
            ' CLng rounds a fractional value to the nearest whole number, with halves going to
            ' even. The result is then written in parameter.Size bytes, most significant first.
            Return BinaryConverter.GetBytes(CLng(parameter.Value), parameter.Size, Endianness.BigEndian)
        End Function
    End Class
End Namespace
