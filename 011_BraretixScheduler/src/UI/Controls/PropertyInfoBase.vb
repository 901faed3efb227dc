' Base for property-group rules: it stores an owner and a property name, and declares Action,
' which subclasses implement over a list and a reference item.
Namespace UI.Controls
Public MustInherit Class PropertyInfoBase
  
    Public Sub New(ByVal value As Object, ByVal propertyname As String)
        Me.Owner = value
        Me.PropertyName = propertyname
    End Sub

    Public MustOverride Function Action(items As Object, value As Object) As Boolean

    Public Overridable Function IsConcerned(ByVal name As String) As Boolean
        ' The match is an ordinal, case-sensitive comparison, and an empty or Nothing PropertyName
        ' matches no name.
        Return (Not String.IsNullOrEmpty(PropertyName) AndAlso PropertyName.Equals(name))
    End Function

    Public Property PropertyName As String

    Private m_Owner As Object
    Public Property Owner() As Object
        Get
            Return Me.m_Owner
        End Get
        Protected Set(ByVal value As Object)
            Me.m_Owner = value
        End Set
    End Property
End Class


End Namespace
