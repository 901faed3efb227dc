' Holds one integer priority for a field or property, fixed at construction, with at most one per
' member; no range is enforced.
Namespace Properties
   <AttributeUsageAttribute(AttributeTargets.Field Or AttributeTargets.Property, AllowMultiple:=False)> _
   Public NotInheritable Class PriorityAttribute
      Inherits Attribute

      Private m_Priority As Integer

      Public ReadOnly Property Priority As Integer
         Get
            Return Me.m_Priority
         End Get
      End Property

      Public Sub New(ByVal priority As Integer)
         Me.m_Priority = priority
      End Sub

   End Class
End Namespace
