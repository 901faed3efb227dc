' Declares a class-level attribute, allowed once per class, whose only content is a read-only flag
' set through its constructor.
Namespace Configuration.Common
  <AttributeUsage(AttributeTargets.Class, AllowMultiple:=False)>
  Public Class PresentValueCompatibleAttribute
    Inherits Attribute

    Private m_IsCompatible As Boolean
    Public ReadOnly Property IsCompatible As Boolean
      Get
        Return m_IsCompatible
      End Get
    End Property

    Public Sub New(ByVal isCompatible As Boolean)
      Me.m_IsCompatible = isCompatible
    End Sub

  End Class
End Namespace
