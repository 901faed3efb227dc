' Marks a field, property or class, at most once each, with a single flag that is fixed by the
' constructor and read back through StaticMember.
Namespace Properties
	<AttributeUsage(AttributeTargets.Field Or AttributeTargets.Property Or AttributeTargets.Class, AllowMultiple:=False)>
	Public NotInheritable Class StaticCollectionMemberAttribute

		Inherits Attribute

#Region "Constants and Fields"

		Private m_StaticMember	As Boolean = False

#End Region

#Region "Properties"

		Public ReadOnly Property StaticMember() As Boolean
			Get
				Return m_StaticMember
			End Get
		End Property

#End Region

		Public Sub New(value As Boolean)
			MyBase.New()

			m_StaticMember = value
		End Sub

	End Class
End Namespace
