' Attribute for instruction-enum members that gives the display text
' Instruction.GetInstructionText returns for that code.
Namespace Compilation.StackBased
  <AttributeUsage(AttributeTargets.Field, AllowMultiple:=False)>
  Public Class InstructionTextAttribute
    Inherits Attribute

    Private m_Text As String

    Public ReadOnly Property Text As String
      Get
        Return m_Text
      End Get
    End Property

    Public Sub New(ByVal text As String)
      m_Text = text
    End Sub
  End Class
End Namespace
