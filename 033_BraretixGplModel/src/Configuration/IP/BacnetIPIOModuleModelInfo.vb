' Holds a model name and model number that are set once through the constructor and exposed
' through read-only properties.
Namespace Configuration.IP
	Public Class BacnetIPIOModuleModelInfo
#Region " Class members "
		Private m_ModelName As String
		Private m_ModelNumber As Int32
#End Region
#Region " Properties "
		Public ReadOnly Property ModelName() As String
			Get
				Return m_ModelName
			End Get
		End Property
		Public ReadOnly Property ModelNumber() As Int32
			Get
				Return m_ModelNumber
			End Get
		End Property
#End Region
#Region " Constructor "
		Public Sub New(ByVal modelName As String, ByVal modelNumber As Int32)
			m_ModelName = modelName
			m_ModelNumber = modelNumber
		End Sub
#End Region
	End Class
End Namespace
