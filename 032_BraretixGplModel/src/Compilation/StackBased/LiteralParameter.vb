' Operand holding a constant numeric value and a byte size. ChangeValue can replace the value
' later, while the size stays fixed.
Namespace Compilation.StackBased
  Public Class LiteralParameter
    Inherits InstructionParameter

    Private m_Value As Double
    Private m_Size As Integer = 2

    Public Overrides ReadOnly Property Value As Double
      Get
        Return m_Value
      End Get
    End Property

    Public Overrides ReadOnly Property Size As Integer
      Get
        Return m_Size
      End Get
    End Property

    Public Sub New(ByVal value As Double, ByVal size As Integer)
      m_Value = value
      m_Size = size
    End Sub

    ''' <summary>
    ''' The change is seen by every instruction that holds this same object.
    ''' </summary>
    Public Sub ChangeValue(ByVal newValue As Double)
      m_Value = newValue
    End Sub
  End Class
End Namespace
