Namespace Configuration.IP2
	''' <summary>
	''' IP2 Device collection name
	''' </summary>
	<System.AttributeUsage(System.AttributeTargets.Field Or System.AttributeTargets.Property, AllowMultiple:=False)> _
	Public Class IP2DeviceCollectionNameAttribute
		Inherits Attribute

#Region "Properties"

		''' <summary>
		''' Name
		''' </summary>
		Public ReadOnly Property Name As String

#End Region

#Region "Public Methods"

		''' <summary>
		''' Constructor
		''' </summary>
		''' <param name="name">device collection name</param>
		Public Sub New(name As String)
			' The name is stored as given. AllowMultiple is False, so a field or property carries
			' at most one collection name.
			Me.Name = name
		End Sub

#End Region

	End Class

End Namespace
