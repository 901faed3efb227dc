' Attribute for instruction-enum members that declares how much an instruction changes the stack,
' either as a fixed count or as a value derived from one of its parameters.
Namespace Compilation.StackBased
  <AttributeUsage(AttributeTargets.Field, AllowMultiple:=False)>
  Public Class InstructionStackModifierAttribute
    Inherits Attribute

    Private m_Count As Integer
    Private m_ParameterIndex As Integer
    Private m_NegateValue As Boolean
    Private m_Mask As Integer
    Private m_IsParameter As Boolean

    Public ReadOnly Property Count As Integer
      Get
        Return m_Count
      End Get
    End Property

    Public ReadOnly Property Offset As Integer
      Get
        ' Offset shares storage with Count, because the parameter constructor stores the offset
        ' there.
        Return Count
      End Get
    End Property

    Public ReadOnly Property ParameterIndex As Integer
      Get
        Return m_ParameterIndex
      End Get
    End Property

    Public ReadOnly Property NegateValue As Boolean
      Get
        Return m_NegateValue
      End Get
    End Property

    Public ReadOnly Property Mask As Integer
      Get
        Return m_Mask
      End Get
    End Property

    Public ReadOnly Property IsParameter As Boolean
      Get
        Return m_IsParameter
      End Get
    End Property

    ''' <summary>
    ''' Fixed form: IsParameter stays False, so Count is returned as it is.
    ''' </summary>
    Public Sub New(ByVal count As Integer)
      m_Count = count
    End Sub

    ''' <summary>
    ''' Parameter-based form: the parameter at index is masked and optionally negated, and offset is
    ''' added only when it is negated.
    ''' </summary>
    Public Sub New(ByVal index As Integer, ByVal offset As Integer, ByVal mask As Integer, ByVal negateValue As Boolean)
      m_ParameterIndex = index
      m_Count = offset
      m_Mask = mask
      m_NegateValue = negateValue
      m_IsParameter = True
    End Sub
  End Class
End Namespace
