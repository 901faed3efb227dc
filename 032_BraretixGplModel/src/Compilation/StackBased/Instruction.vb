' Defines the base for stack-machine instructions: an integer code, an ordered parameter list, a
' comment, and layout data such as address and size. Subclasses name an enum type whose members
' carry text and stack-effect attributes. The base reads those attributes through reflection on
' the enum member whose value equals Code, so each code's text and stack change come from the enum
' declaration. Size is the opcode size plus the size of each parameter, and parameters are shown
' as "0x"-prefixed strings built from bytes that the subclass supplies.
Imports System.Reflection

Namespace Compilation.StackBased
  ''' <summary>
  ''' Generic instruction class
  ''' </summary>
  ''' <remarks>Override GetInstructionText() and provide GetInstructionStackModifierCount() else all instructions will have
  ''' appropriate attribtes declared in the relevant Enum type.</remarks>
  <DebuggerDisplay("Code: {Code}, Stack Modifier:{GetInstructionStackModifierCount()}, Description:{Comment}")>
  Public MustInherit Class Instruction
    Private m_Code As Integer
    Private m_Parameters As New List(Of InstructionParameter)
    Private m_Comment As String
    Private m_Tag As Object
    Private m_IsRestartInstruction As Boolean
    Private m_Address As Integer

    Public MustOverride ReadOnly Property OpCodeSize As Integer
    Protected MustOverride ReadOnly Property InstructionCodeEnumType As Type
    Public MustOverride Function IsBranchInstruction(ByVal branchType As InstructionCode) As Boolean
    Public MustOverride Function GetParameterBytes(ByVal parameter As InstructionParameter) As Byte()

    Public ReadOnly Property Code As Integer
      Get
        Return m_Code
      End Get
    End Property

    Public ReadOnly Property Parameters As List(Of InstructionParameter)
      Get
        Return m_Parameters
      End Get
    End Property

    Public Property Comment As String
      Get
        Return m_Comment
      End Get
      Set(ByVal value As String)
        m_Comment = value
      End Set
    End Property

    Public Overridable ReadOnly Property IntermediateLanguageOnly As Boolean
      Get
        Return False
      End Get
    End Property

    Public Property Tag As Object
      Get
        Return m_Tag
      End Get
      Set(ByVal value As Object)
        m_Tag = value
      End Set
    End Property

    Public Property IsRestartInstruction As Boolean
      Get
        Return m_IsRestartInstruction
      End Get
      Set(ByVal value As Boolean)
        m_IsRestartInstruction = value
      End Set
    End Property

    Public Property Address As Integer
      Get
        Return m_Address
      End Get
      Set(ByVal value As Integer)
        m_Address = value
      End Set
    End Property

    Public ReadOnly Property TotalInstructionSize As Integer
      Get
        Dim result As Integer
        ' Each parameter goes through GetParameterSize so a subclass can size operands differently
        ' from Parameter.Size; for example, two 2-byte operands with a 1-byte opcode total 5.
        For Each parameter In Parameters
          result += GetParameterSize(parameter)
        Next
        Return result + OpCodeSize
      End Get
    End Property

    Protected Sub New(ByVal code As Integer)
      m_Code = code
    End Sub

    Protected Sub New(ByVal code As Integer, ByVal comment As String, ByVal ParamArray parameters As InstructionParameter())
      m_Code = code
      m_Comment = comment
      ' Parameters are appended in the order given, and stack-modifier attributes refer to them by
      ' their index in this list.
      Me.Parameters.AddRange(parameters)
    End Sub

    Protected Sub New(ByVal code As Integer, ByVal parameter As InstructionParameter)
      m_Code = code
      m_Parameters.Add(parameter)
    End Sub

    Public Overridable Function GetInstructionText() As String
      ' Codes not defined in the enum yield an empty string instead of failing the name lookup
      ' below.
      If Not [Enum].IsDefined(InstructionCodeEnumType, Code) Then
        Return String.Empty
      End If
      Dim attributes() As InstructionTextAttribute = DirectCast(InstructionCodeEnumType.GetField([Enum].GetName(InstructionCodeEnumType, Code)).GetCustomAttributes(GetType(InstructionTextAttribute), False), InstructionTextAttribute())
      If attributes.Length > 0 Then
        Return attributes(0).Text
      End If
      ' A defined code that lacks InstructionTextAttribute returns this fixed placeholder rather
      ' than an empty string.
      Return "MISSING INSTRUCTION TEXT"
    End Function

    Public Overridable Function GetInstructionStackModifierCount() As Integer
      If Not [Enum].IsDefined(InstructionCodeEnumType, Code) Then
        Return 0
      End If
      Dim fieldInfo As FieldInfo = InstructionCodeEnumType.GetField([Enum].GetName(InstructionCodeEnumType, Code))
      Dim attributes() As InstructionStackModifierAttribute = DirectCast(fieldInfo.GetCustomAttributes(GetType(InstructionStackModifierAttribute), False), InstructionStackModifierAttribute())
      If attributes.Length > 0 Then
        Dim attr As InstructionStackModifierAttribute = attributes(0)
        ' A fixed attribute returns its count directly; a parameter-based one reads the operand at
        ' ParameterIndex, converts its Double value to Long and masks it.
        If Not attr.IsParameter Then
          Return attr.Count
        Else
          If attr.NegateValue Then
            ' The masked value is negated and the offset is added, so value 5, mask 255 and offset
            ' 1 give -5 + 1 = -4; the non-negated branch ignores the offset.
            Return CInt((-(CLng(Parameters(attr.ParameterIndex).Value) And attr.Mask)) + attr.Offset)
          Else
            Return CInt(CLng(Parameters(attr.ParameterIndex).Value) And attr.Mask)
          End If
        End If
      End If
      Return 0
    End Function

    Public Overridable Function GetParameterStringValue(ByVal parameter As InstructionParameter) As String
      Dim bytes() As Byte = GetParameterBytes(parameter)
      ' Pads on the left with zeros to two characters per byte, so two bytes give at least four
      ' characters after the prefix.
      Return "0x" + Braretix.[Shared].Tools.ArrayTools.ConvertByteArrayToString(bytes).PadLeft(bytes.Length * 2, "0"c)
    End Function

    Protected Overridable Function GetParameterSize(ByVal parameter As InstructionParameter) As Integer
      Return parameter.Size
    End Function
  End Class
End Namespace
