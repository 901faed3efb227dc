Namespace Logging

	''' <summary>
	''' Provides the names of the loggers of this assembly
	''' </summary>
	Public NotInheritable Class LoggerNameProvider

		''' <summary>
		''' Logger names are "Shared." plus a suffix, for example "Shared.XmlTools".
		''' </summary>
		Private Shared _AsemblyLogginName As Object = "Shared"

		''' <summary>
		''' Only shared members are used, so no instance is created.
		''' </summary>
		Private Sub New()
		End Sub

		Public Shared ReadOnly Property InstanceInformation() As String
			Get
				Return _AsemblyLogginName & ".InstanceInformation"
			End Get
		End Property

		Public Shared ReadOnly Property XmlTools() As String
			Get
				Return _AsemblyLogginName & ".XmlTools"
			End Get
		End Property

	End Class

End Namespace
