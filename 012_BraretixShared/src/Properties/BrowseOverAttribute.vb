' Class-level attribute holding one Boolean flag, fixed in the constructor and readable as
' BrowseOver or, through the privately implemented IBooleanAttribute.IsTrue, by code that reads
' such flags generically.
Namespace Properties
   <AttributeUsageAttribute(AttributeTargets.Class, AllowMultiple:=False)> _
   Public NotInheritable Class BrowseOverAttribute
      Inherits Attribute
      Implements IBooleanAttribute

      Private m_BrowseOver As Boolean

      Public ReadOnly Property BrowseOver As Boolean
         Get
            Return Me.m_BrowseOver
         End Get
      End Property

      Public Sub New(ByVal browseOver As Boolean)
         Me.m_BrowseOver = browseOver
      End Sub

      Private ReadOnly Property IsTrue As Boolean Implements IBooleanAttribute.IsTrue
         Get
            Return Me.BrowseOver
         End Get
      End Property

   End Class
End Namespace
