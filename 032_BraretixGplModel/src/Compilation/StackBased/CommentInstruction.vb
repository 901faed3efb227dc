' Represents a text-only pseudo-instruction that carries a comment into the intermediate listing.
' It occupies no bytes and leaves the stack unchanged, with code -1 and no parameters.
Namespace Compilation.StackBased
  Public Class CommentInstruction
    Inherits Instruction

    Public Overrides ReadOnly Property IntermediateLanguageOnly As Boolean
      Get
        Return True
      End Get
    End Property

    Public Overrides ReadOnly Property OpCodeSize As Integer
      Get
        Return 0
      End Get
    End Property

    Protected Overrides ReadOnly Property InstructionCodeEnumType As Type
      Get
        Return Nothing
      End Get
    End Property

    Public Sub New(ByVal comment As String)
      ' The empty parameter array leaves Parameters empty, so TotalInstructionSize comes out as 0.
      MyBase.New(-1, comment)
    End Sub

    ''' <summary>
    ''' Text and stack count are overridden because the base versions look up Code in
    ''' InstructionCodeEnumType, which is Nothing here.
    ''' </summary>
    Public Overrides Function GetInstructionText() As String
      Return Comment
    End Function

    Public Overrides Function GetInstructionStackModifierCount() As Integer
      Return 0
    End Function

    Public Overrides Function IsBranchInstruction(ByVal branchType As InstructionCode) As Boolean
      Return False
    End Function

    Public Overrides Function GetParameterStringValue(ByVal parameter As InstructionParameter) As String
      Return Comment
    End Function

    Public Overrides Function GetParameterBytes(ByVal parameter As InstructionParameter) As Byte()
      Return New Byte() {}
    End Function
  End Class
End Namespace
