Namespace Commands

	''' <summary>
	''' Defines the base class for command objects.
	''' A command is an action with a state that allows undo and redo functions.
	''' </summary>
	Public MustInherit Class Command

	#Region "Constructors"

		''' <summary>
		'''     Creates a new instnce of the <see cref="Command" /> class.
		''' </summary>
		Protected Sub New()
		End Sub

	#End Region

	#Region "Properties"

		''' <summary>
		'''     Indicates whether this command can be executed while debugging.
		''' </summary>
		Public Overridable ReadOnly Property CanExecuteWhileDebugging As Boolean
			Get
				' Subclasses must override this to opt in to running while debugging.
				Return False
			End Get
		End Property

	#End Region

	#Region "Methods"

		''' <summary>
		'''     Undoes this action. 
		''' </summary>
		Public MustOverride Sub Undo()

		''' <summary>
		'''     Redoes this action.
		''' </summary>
		Public MustOverride Sub Execute()

		''' <summary>
		'''     Redoes this action.
		''' </summary>
		Public Sub Redo()
			' Not overridable, so the redo logic of every command lives in Execute.
			Execute()
		End Sub

	#End Region

	End Class

End Namespace
