' Carries one Boolean searchable flag for a field or property, fixed when constructed, readable
' directly or through the generic IBooleanAttribute contract.
Namespace Properties
   <AttributeUsageAttribute(AttributeTargets.Field Or AttributeTargets.Property, AllowMultiple:=False)> _
   Public NotInheritable Class SearchablePropertyAttribute
      Inherits Attribute
      Implements IBooleanAttribute

      Private m_Searchable As Boolean
      Public ReadOnly Property Searchable As Boolean
         Get
            Return Me.m_Searchable
         End Get
      End Property

      Public Sub New(ByVal searchable As Boolean)
         Me.m_Searchable = searchable
      End Sub

      ''' <summary>
      ''' As a private interface implementation, IsTrue is reachable only through an
      ''' IBooleanAttribute reference and returns the same value as Searchable.
      ''' </summary>
      Private ReadOnly Property IsTrue As Boolean Implements IBooleanAttribute.IsTrue
         Get
            Return Me.Searchable
         End Get
      End Property

   End Class
End Namespace
