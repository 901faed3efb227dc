' Marks a class with a ResourceMode that is given once at construction and read back through Mode.
Namespace Configuration
<AttributeUsage(AttributeTargets.Class)> _
Public Class DefaultResourceModeAttribute
	Inherits Attribute

#Region "Fields"
	Private m_Mode As ResourceMode
#End Region

#Region "Properties"
	Public ReadOnly Property Mode() As ResourceMode
		Get
			Return m_Mode
		End Get
	End Property
#End Region

#Region "Contructors"
	Public Sub New(mode As ResourceMode)
		m_Mode = mode
	End Sub
#End Region

End Class
End Namespace
