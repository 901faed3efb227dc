' Marks a class with one integer point type identifier, which is fixed at construction and read
' through PointTypeId.
Namespace Configuration.ShortStack
<AttributeUsage(AttributeTargets.Class, AllowMultiple:=False)>
Public Class PointTypeIdAttribute
	Inherits Attribute

	Private m_PointTypeId As Integer

	Public ReadOnly Property PointTypeId() As Integer
		Get
			Return m_PointTypeId
		End Get
	End Property

	Public Sub New(pointTypeId As Integer)
		m_PointTypeId = pointTypeId
	End Sub
End Class
End Namespace
