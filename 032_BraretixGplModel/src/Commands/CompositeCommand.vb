Imports System.Collections.Generic

Namespace Commands

	''' <summary>
	''' <para>Represents a composite action consisted of one or more <see cref="Command"/> objects.</para>
	''' </summary>
	Public Class CompositeCommand
		Inherits Command

		''' <summary>
		''' <para>Creates a new instance of the object.</para>
		''' </summary>
		Public Sub New()
			MyBase.New()
			m_Commands = New List(Of Command)()
		End Sub

		Private m_Commands As List(Of Command)

		''' <summary>
		''' <para>Gets a list of <see cref="Command"/> objects that consist up the composite command</para>
		''' </summary>
		Public ReadOnly Property Commands() As List(Of Command)
			Get
				' The live list is returned, so commands added later change what undo and redo
				' replay.
				Return m_Commands
			End Get
		End Property

		''' <summary>
		''' <para>Indicates whether this command can be executed while debugging.</para>
		''' </summary>
		Public Overrides ReadOnly Property CanExecuteWhileDebugging As Boolean
			Get
				' An empty composite gives True.
				For Each command As Command In Commands
					If Not command.CanExecuteWhileDebugging Then
						Return False
					End If
				Next
				Return True
			End Get
		End Property

		''' <summary>
		'''     Redoes this action.
		''' </summary>
		Public Overrides Sub Execute()

			' Runs in list order; an exception stops the loop with the earlier commands already
			' applied.
			For i As Integer = 0 To m_Commands.Count - 1
				m_Commands(i).Execute()
			Next
		End Sub

		''' <summary>
		'''     Undoes this action. 
		''' </summary>
		Public Overrides Sub Undo()

			' Reverse order, so each command is undone against the state its own Execute left.
			For i As Integer = m_Commands.Count - 1 To 0 Step -1
				m_Commands(i).Undo()
			Next

		End Sub

	End Class

End Namespace
