' Defines BACnet instructions for the stack-based compiler, with one-byte opcodes and their own
' rules for turning parameters into bytes. IsBranchInstruction maps the generic branch kinds to
' this set's raw opcode values. GetParameterBytes and GetParameterSize use the same test: a
' parameter value above 254 on a stack-management instruction. When that test holds, the parameter
' takes three bytes, so the reported size and the emitted bytes stay equal. Otherwise, data
' parameters become big-endian floats and all other parameters become big-endian integers of their
' own Size.
Imports System
Imports System.Collections.Generic
Imports System.Text

Imports Braretix.Gpl.Model.Compilation.StackBased
Imports Braretix.Shared.Tools

Namespace Compilation.Bacnet
    Public Class BacnetInstruction
        Inherits Instruction

#Region "Constants"

        ''' <summary>
        ''' Widths in bytes. Within this class, only BacnetOpCodeSize is read, through OpCodeSize.
        ''' </summary>
        Public Const BacnetOpCodeSize As Integer = 1
        Public Const BacnetAddressSize As Integer = 4
        Public Const BacnetStackPointerSize As Integer = 1
        Public Const BacnetDataSize As Integer = 4
        Public Const BacnetMemoryDeviceSize As Integer = 1
        Public Const BacnetMemoryDeviceOffsetSize As Integer = 1


#End Region

#Region "Properties"

        ''' <summary>
        '''Gets the OpCode size in bytes.
        ''' </summary>
        Public Overrides ReadOnly Property OpCodeSize As Integer
            Get
                Return BacnetInstruction.BacnetOpCodeSize
            End Get
        End Property

        ''' <summary>
        ''' Returns the same enum that every constructor takes as its code argument.
        ''' </summary>
        Protected Overrides ReadOnly Property InstructionCodeEnumType As Type
            Get
                Return GetType(BacnetInstructionCode)
            End Get

        End Property

#End Region


#Region "Constructors"

        Public Sub New(ByVal code As BacnetInstructionCode)
            MyBase.New(code)
        End Sub

        Public Sub New(ByVal code As BacnetInstructionCode, ByVal comment As String, ByVal ParamArray parameters As InstructionParameter())
            MyBase.New(code, comment, parameters)
        End Sub

        Public Sub New(ByVal code As BacnetInstructionCode, ByVal parameter As InstructionParameter)
            MyBase.New(code, parameter)
        End Sub

#End Region

#Region "Public Functions"

        ''' <summary>
        ''' Determines whether this instruction is a branch instruction with the
        ''' given condition
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides Function IsBranchInstruction(ByVal branchType As InstructionCode) As Boolean
            ' Compares the raw Code against one opcode value per generic branch kind. Any other
            ' kind, including non-branch codes, gives False.
            Select Case branchType
                Case InstructionCode.Branch
                    Return MyBase.Code = 2

                Case InstructionCode.BranchZero
                    Return MyBase.Code = 4

                Case InstructionCode.BranchNotZero
                    Return MyBase.Code = 3

                Case Else
                    Return False
            End Select
        End Function

        ''' <summary>
        ''' Converts the parameter into the corresponding array of byte to output.
        ''' </summary>
        ''' <param name="parameter">Parameter to convert</param>
        ''' <returns>Array of byte corresponding to the value parameter.</returns>
        ''' <remarks></remarks>
        Public Overrides Function GetParameterBytes(ByVal parameter As InstructionParameter) As Byte()

            ' Data parameters are always converted with CSng, whatever their stored type, so an
            ' integer value 5 is emitted as the single-precision float 5.0 in big-endian order.
            If TypeOf parameter Is BacnetDataParameter Then

                'This is a data, or a push data, pop data.
                'We always want to convert it to a floating point value.
                Dim result = BinaryConverter.GetBytes(CSng(parameter.Value), Endianness.BigEndian)

                Return result

            Else
                'Check if we have to precompute a stack parameter
                If parameter.Value > 254 AndAlso IsStackManagementInstruction() Then

                    ' For values that do not fit the short form, the converter is asked for
                    ' exactly two big-endian bytes, which are prefixed with 0xFF. For example, 300
                    ' becomes 0xFF followed by the two bytes for 300, three bytes in all, matching
                    ' GetParameterSize.
                    Dim result = BinaryConverter.GetBytes(CLng(parameter.Value), 2, Endianness.BigEndian)

                    Return New Byte() {&HFF, result(0), result(1)}

                Else
                    ' Values of 254 or less, and any value on a non-stack instruction, are written
                    ' at the parameter's declared Size in big-endian order.
                    Return BinaryConverter.GetBytes(CLng(parameter.Value), parameter.Size, Endianness.BigEndian)
                End If


            End If
        End Function

#End Region

#Region "Private Functions"

        Private Function IsStackManagementInstruction() As Boolean
            ' Eight codes count as stack management. Only these can switch to the three-byte
            ' extended parameter form.
            Select Case CType(Me.Code, BacnetInstructionCode)
                Case BacnetInstructionCode.Drop, BacnetInstructionCode.DropCount, BacnetInstructionCode.Pop, BacnetInstructionCode.PopReverse, _
                    BacnetInstructionCode.Push, BacnetInstructionCode.PushReverse, BacnetInstructionCode.Exchange, BacnetInstructionCode.Move
                    Return True
                Case Else
                    Return False
            End Select
        End Function

        Protected Overrides Function GetParameterSize(parameter As InstructionParameter) As Integer
            ' This must mirror the test in GetParameterBytes exactly. If they differ, the size
            ' reported here no longer matches the bytes actually written.
            If (parameter.Value > 254 AndAlso IsStackManagementInstruction()) Then
                Return 1 + 2
            Else
                Return MyBase.GetParameterSize(parameter)
            End If
        End Function


#End Region

    End Class
End Namespace
