' Supplies fixed NLog logger names through shared read-only properties, so code that asks
' LogManager for the same name gets the same logger. XmlTools, for example, gets its logger from
' the XmlTools name. The class cannot be subclassed because it is NotInheritable, and the private
' constructor means no instance can be created from outside it.
#Region "Namespaces and module imports"
Imports NLog

#End Region

Namespace Logging

	''' <summary>
	''' Provides a central location for NLog logger names
	''' </summary>
	''' <remarks></remarks>
	Public NotInheritable Class LoggerNameProvider

		Private Sub New()

		End Sub

		Public Shared ReadOnly Property Configuration() As String
			Get
				Return "ConfigurationLogger"
			End Get
		End Property

		Public Shared ReadOnly Property Runtime() As String
			Get
				Return "RuntimeLogger"
			End Get
		End Property

		Public Shared ReadOnly Property Framework() As String
			Get
				Return "FrameworkLogger"
			End Get
		End Property

		Public Shared ReadOnly Property Extensions() As String
			Get
				Return "ExtensionsLogger"
			End Get
		End Property

		Public Shared ReadOnly Property XmlTools() As String
			Get
				Return "XmlToolsLogger"
			End Get
		End Property

	End Class

End Namespace
