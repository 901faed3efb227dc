Imports Braretix.Gpl.Model.Compilation.StackBased
Imports Braretix.Shared.Tools

Namespace Compilation.IP

  Public Class IPInstruction

    Inherits Instruction

#Region "Public Constants"

    ''' <summary>
    ''' All sizes below are in bytes.
    ''' </summary>
    Public Const IPOpCodeSize As Integer = 1
    Public Const IPAddressSize As Integer = 4
    Public Const IPStackPointerSize As Integer = 2
    Public Const IPDataSize As Integer = 4
    Public Const IPMemoryDeviceSize As Integer = 2
    Public Const IPMemoryDeviceOffsetSize As Integer = 2
    Public Const IPMultipleParameterDataTypeSize As Integer = 1

#End Region

#Region "Public Properties"

    ''' <inheritdoc/>
    Public Overrides ReadOnly Property OpCodeSize As Integer
      Get
        Return IPOpCodeSize
      End Get
    End Property

#End Region

#Region "Protected Properties"

    Protected Overrides ReadOnly Property InstructionCodeEnumType As Type
      Get
        Return GetType(IPInstructionCode)
      End Get
    End Property

#End Region

#Region "Public Constructors"

    ''' <summary>
    ''' Creates a new instance of the <see cref="IPInstruction"/> class with the specified arguments.
    ''' </summary>
    ''' <param name="code">The instruction code.</param>
    Public Sub New(code As IPInstructionCode)
      MyBase.New(code)
    End Sub

    ''' <summary>
    ''' Creates a new instance of the <see cref="IPInstruction"/> class with the specified arguments.
    ''' </summary>
    ''' <param name="code">The instruction code.</param>
    ''' <param name="comment">The instruction comment.</param>
    ''' <param name="parameters">The instruction parameters.</param>
    Public Sub New(code As IPInstructionCode, comment As String, ParamArray parameters() As InstructionParameter)
      MyBase.New(code, comment, parameters)
    End Sub

    ''' <summary>
    ''' Creates a new instance of the <see cref="IPInstruction"/> class with the specified arguments.
    ''' </summary>
    ''' <param name="code">The instruction code.</param>
    ''' <param name="parameter">The instruction parameter.</param>
    Public Sub New(code As IPInstructionCode, parameter As InstructionParameter)
      MyBase.New(code, parameter)
    End Sub

#End Region

#Region "Public Functions"

    ''' <summary>
    ''' Maps the generic branch kinds onto IP opcodes. Every other kind returns False.
    ''' </summary>
    Public Overrides Function IsBranchInstruction(branchType As InstructionCode) As Boolean
      Select Case branchType
        Case InstructionCode.BranchNotZero
          Return Code = IPInstructionCode.BranchNotZero
        Case InstructionCode.Branch
          Return Code = IPInstructionCode.Branch
        Case InstructionCode.BranchZero
          Return Code = IPInstructionCode.BranchZero
        Case Else
          Return False
      End Select
    End Function

    Public Overrides Function GetParameterBytes(parameter As InstructionParameter) As Byte()
      ' A single-precision float holds integers exactly only up to 2^24 (16777216). A packed index
      ' of 16777217 or more, meaning a resource index of 256 or higher, is rounded when encoded.
      If TypeOf parameter Is IPDataParameter Then
        ' Data are transferred as a float.
        Return BinaryConverter.GetBytes(CSng(parameter.Value), Endianness.LittleEndian)
      End If

      ' Other parameters are truncated to their declared Size in little-endian order. CLng rounds
      ' a fractional value to the nearest even integer.
      Return BinaryConverter.GetBytes(CLng(parameter.Value), parameter.Size, Endianness.LittleEndian)
    End Function

    ''' <summary>
    ''' Determines if the current instruction is related to the management of the stack.
    ''' </summary>
    ''' <returns><b>true</b> if the instruction is a stack management instruction; <b>false</b> otherwise.</returns>
    Private Function IsStackManagementInstruction() As Boolean
      Select Case CType(Code, IPInstructionCode)
        Case IPInstructionCode.Drop,
             IPInstructionCode.DropCount,
             IPInstructionCode.Pop,
             IPInstructionCode.PopReverse,
             IPInstructionCode.Push,
             IPInstructionCode.PushReverse,
             IPInstructionCode.Exchange,
             IPInstructionCode.Move

          Return True

      End Select

      Return False
    End Function

#End Region

  End Class

End Namespace
