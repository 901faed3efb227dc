Imports Braretix.Shared.Tools

Namespace Compilation.ShortStack
    ''' <summary>
    ''' Represents an instruction for a ShortStack code.
    ''' </summary>
    Public Class ShortStackInstruction
        Inherits StackBased.Instruction

#Region "Constants"

        ''' <summary>
        ''' Specifies the default size in bytes of the ShortStack opcode.
        ''' </summary>
        Public Const ShortStackOpCodeSize As Integer = 1

        ''' <summary>
        ''' Specifies the default size in bytes of a ShortStack address.
        ''' </summary>
        Public Const ShortStackAddressSize As Integer = 4

        ''' <summary>
        ''' Specifies the default size in bytes of a ShortStack stack pointer.
        ''' </summary>
        Public Const ShortStackStackPointerSize As Integer = 1

        ''' <summary>
        ''' Specifies the default size in bytes of a ShortStack data parameter.
        ''' </summary>
        Public Const ShortStackDataSize As Integer = 4

        ''' <summary>
        ''' Specifies the default size in bytes of a ShortStack memory device.
        ''' </summary>
        Public Const ShortStackMemoryDeviceSize As Integer = 1

        ''' <summary>
        ''' Specifies the default size in bytes of a ShortStack memory device offset.
        ''' </summary>
        Public Const ShortStackMemoryDeviceOffsetSize As Integer = 1

#End Region


        ''' <inheritdoc/>
        Public Overrides ReadOnly Property OpCodeSize() As Integer
            Get
                Return ShortStackOpCodeSize
            End Get
        End Property


        ''' <inheritdoc/>
        Protected Overrides ReadOnly Property InstructionCodeEnumType() As System.Type
            Get
                Return GetType(ShortStackInstructionCode)
            End Get
        End Property


#Region "Constructors"

        ''' <summary>
        ''' Initializes a new <see cref="ShortStackInstruction"/>.
        ''' </summary>
        ''' <param name="code">The code for that instruction.</param>
        Public Sub New(ByVal code As ShortStackInstructionCode)
            MyBase.New(code)
        End Sub


        ''' <summary>
        ''' Initializes a new <see cref="ShortStackInstruction"/>.
        ''' </summary>
        ''' <param name="code">The <see cref="ShortStackInstructionCode"/> for that instruction.</param>
        ''' <param name="comment">The comment to be displayed about this instruction.</param>
        ''' <param name="parameters">The list of <see cref="StackBased.InstructionParameter">parameters</see> for this instruction.</param>
        Public Sub New(ByVal code As ShortStackInstructionCode, ByVal comment As String, ByVal ParamArray parameters() As StackBased.InstructionParameter)
            MyBase.New(code, comment, parameters)
        End Sub


        ''' <summary>
        ''' Initializes a new <see cref="ShortStackInstruction"/>.
        ''' </summary>
        ''' <param name="code">The <see cref="ShortStackInstructionCode"/> for that instruction.</param>
        ''' <param name="parameter">A <see cref="StackBased.InstructionParameter"/> for this instruction.</param>
        Public Sub New(ByVal code As ShortStackInstructionCode, ByVal parameter As StackBased.InstructionParameter)
            MyBase.New(code, parameter)
        End Sub

#End Region


        ''' <inheritdoc/>
        Public Overrides Function IsBranchInstruction(ByVal branchType As StackBased.InstructionCode) As Boolean
            ' Maps the generic branch kinds to their ShortStack codes. Any other kind gives False.
            Select Case branchType
                Case StackBased.InstructionCode.Branch
                    Return (Me.Code = ShortStackInstructionCode.Branch)

                Case StackBased.InstructionCode.BranchZero
                    Return (Me.Code = ShortStackInstructionCode.BranchZero)

                Case StackBased.InstructionCode.BranchNotZero
                    Return (Me.Code = ShortStackInstructionCode.BranchNotZero)

                Case Else
                    Return False
            End Select
        End Function


        ''' <inheritdoc/>
        Public Overrides Function GetParameterBytes(ByVal parameter As StackBased.InstructionParameter) As Byte()
            ' Data parameters are checked first, so the 254 escape below never applies to them
            ' here.
            If TypeOf (parameter) Is ShortStackDataParameter Then
                ' Every NaN is written as the same fixed four-byte pattern instead of going
                ' through the Single conversion.
                If Single.IsNaN(CSng(parameter.Value)) Then
                    Return BinaryConverter.GetBytes(&H7FC00000, Endianness.LittleEndian)
                Else
                    ' Narrowing Double to Single rounds, so 0.1 is stored as the nearest Single,
                    ' not exactly 0.1.
                    Return BinaryConverter.GetBytes(CSng(parameter.Value), Endianness.LittleEndian)
                End If
            ElseIf ((parameter.Value > 254) AndAlso IsStackManagementInstruction()) Then

                'Stack Management Instruction with more than 254 arguments.
                Dim temp As Byte() = BinaryConverter.GetBytes(CLng(parameter.Value), 2, Endianness.LittleEndian)
                Return New Byte() {&HFF, temp(0), temp(1)}
            Else

                ' Other parameters are written little-endian in their declared size. CLng rounds
                ' fractions to the nearest even integer, so 2.5 becomes 2.
                Return BinaryConverter.GetBytes(CLng(parameter.Value), parameter.Size, Endianness.LittleEndian)
            End If
        End Function


        Protected Overrides Function GetParameterSize(ByVal parameter As StackBased.InstructionParameter) As Integer
            ' This must agree with GetParameterBytes: the three bytes are the 0xFF marker and two
            ' value bytes.
            If ((parameter.Value > 254) AndAlso IsStackManagementInstruction()) Then
                Return 3
            Else
                Return MyBase.GetParameterSize(parameter)
            End If
        End Function


        ''' <summary>
        ''' These are the instructions whose one-byte stack operands may take the 0xFF escape form.
        ''' </summary>
        Private Function IsStackManagementInstruction() As Boolean
            Select Case CType(Me.Code, ShortStackInstructionCode)
                Case ShortStackInstructionCode.Drop,
                     ShortStackInstructionCode.DropCount,
                     ShortStackInstructionCode.Pop,
                     ShortStackInstructionCode.PopReverse,
                     ShortStackInstructionCode.Push,
                     ShortStackInstructionCode.PushReverse,
                     ShortStackInstructionCode.Exchange,
                     ShortStackInstructionCode.Move

                    Return True
                Case Else
                    Return False
            End Select
        End Function

    End Class
End Namespace
