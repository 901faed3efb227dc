' Class-only attribute, applied at most once per class, that carries one Boolean flag fixed at
' construction and exposed read-only through IsDefault.
Namespace Configuration.IP.SmartSense

  <AttributeUsage(AttributeTargets.Class, AllowMultiple:=False)>
  Public Class SmartSenseDefaultConfigurationResourceAttribute
    Inherits Attribute

    Private m_IsDefault As Boolean

    Public ReadOnly Property IsDefault As Boolean
      Get
        Return m_IsDefault
      End Get
    End Property

    Public Sub New(ByVal isDefault As Boolean)
      m_IsDefault = isDefault
    End Sub

  End Class

End Namespace
