Namespace Configuration.Common.Dynamic

	''' <summary>
	''' Event arguments for commands which has been pre-compiled.
	''' </summary>
	Public Class CommandPreCompiledEventArgs
		Inherits EventArgs

		Private m_CommandsToCompile As List(Of DynamicConfigCommand)

		''' <summary>
		''' Gets the commands that were pre-compiled.
		''' </summary>
		Public ReadOnly Property CommandsToCompile As List(Of DynamicConfigCommand)
			Get
				' Returns the live list, not a copy; LinkCommand keeps this reference.
				Return Me.m_CommandsToCompile
			End Get
		End Property

		''' <summary>
		''' Creates a new instance of <see cref="CommandPreCompiledEventArgs"/>.
		''' </summary>
		Public Sub New(ParamArray commandsToCompile As DynamicConfigCommand())
			' Called with no arguments, the ParamArray is an empty array, giving an empty list
			' that the raiser fills.
			Me.m_CommandsToCompile = New List(Of DynamicConfigCommand)
			Me.m_CommandsToCompile.AddRange(commandsToCompile)
		End Sub

	End Class
End Namespace
