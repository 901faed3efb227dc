' Holds one memory element to reset: its element type code, its index and the Single value it is
' set to. The constructor fixes all three values, and afterwards they can only be read.
Namespace Compilation.IP

   Public Class IPMemoryElementResetInfo

#Region " Fields "

      Private m_ElementType As Integer
      Private m_ElementIndex As Integer
      Private m_ResetValue As Single

#End Region ' Fields

#Region " Properties "

      Public ReadOnly Property ElementType() As Integer
         Get
            Return m_ElementType
         End Get
      End Property

      Public ReadOnly Property ElementIndex() As Integer
         Get
            Return m_ElementIndex
         End Get
      End Property

      Public ReadOnly Property ResetValue() As Single
         Get
            Return m_ResetValue
         End Get
      End Property

#End Region ' Properties

#Region " Constructors "

      ''' <summary>
      ''' No range checks are made, so any Integer type or index and any Single value, NaN included,
      ''' is stored as given.
      ''' </summary>
      Public Sub New(ByVal elementType As Integer, ByVal elementIndex As Integer, ByVal resetValue As Single)
         m_ElementType = elementType
         m_ElementIndex = elementIndex
         m_ResetValue = resetValue
      End Sub

#End Region ' Constructors

   End Class

End Namespace
