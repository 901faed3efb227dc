Imports System.Collections.Generic
Imports System.Collections.ObjectModel

Namespace Commands

	''' <summary>
	''' <para>Represents a stack of <see cref="Command"/> objects.</para>
	''' </summary>
	''' <remarks>This object is used for Undo/Redo purposees.</remarks>
	Public Class CommandHistory

		''' <summary>
		''' <para>Occures when a command was successfully executed.</para>
		''' </summary>
		Public Event CommandExecuted As EventHandler

		''' <summary>
		''' <para>Occures when a command was executed after the <see cref="CommandHistory.Undo"/> method.</para>
		''' </summary>
		Public Event CommandReExecuted As EventHandler

		#Region "Fields"

		''' <summary>
		''' Oldest command first. Only Clear creates this list, so Clear must run before any other
		''' member is used.
		''' </summary>
		Private m_CommandStack As List(Of Command)

		#End Region

		#Region "Properties"

		''' <summary>
		''' <para>Gets the cuurent command.</para>
		''' <seealso cref="Undo()"/>
		''' <seealso cref="Redo()"/>
		''' </summary>
		''' <remarks>Is set by the <see cref="CommandHistory.Undo()"/> and the <see cref="CommandHistory.Redo()"/> methods.</remarks>
		Public ReadOnly Property CurrentCommand As Command

		''' <summary>
		''' <para>Gets a collection of <see cref="Command"/> objects that can be undone.</para>
		''' </summary>
		''' <value>The <see cref="Command"/> stack.</value>
		Public ReadOnly Property Commands As ReadOnlyCollection(Of Command)
			Get
				Return m_CommandStack.AsReadOnly()
			End Get
		End Property

		''' <summary>
		''' True whenever any command is recorded; the CurrentCommand position is not considered.
		''' </summary>
		Public ReadOnly Property CanUndo() As Boolean
			Get
				If Me.CommandsStackLenght > 0 Then
					Return True
				Else
					Return False
				End If
			End Get
		End Property

		''' <summary>
		''' CurrentCommand is the oldest undone command, so any listed current command can be
		''' redone. With no current command nothing is undone.
		''' </summary>
		Public ReadOnly Property CanRedo() As Boolean
			Get
				If (Me.CurrentCommand Is Nothing) Then
					Return False
				Else
					If (Me.Commands.IndexOf(Me.CurrentCommand) <> -1) Then
						Return True
					Else
						Return False
					End If
				End If
			End Get
		End Property

		Protected Property CommandsStackLenght() As Integer
			Get
				Return Me.m_CommandStack.Count()
			End Get
			Set(ByVal value As Integer)
			End Set
		End Property

		#End Region

		#Region "Methods"

		''' <summary>
		''' <para>Initializes the list of <see cref="Command"/> objects.</para>
		''' </summary>
		Public Sub Clear()
			' Resetting this makes the next Undo start from the newest command, with nothing to
			' redo.
			_CurrentCommand = Nothing
			If m_CommandStack Is Nothing Then
				m_CommandStack = New List(Of Command)()
			End If
			m_CommandStack.Clear()
		End Sub

		''' <summary>
		''' <para>Adds a command to the list.</para>
		''' </summary>
		''' <param name="command">The <see cref="Command"/> object.</param>
		''' <seealso cref="CommandHistory.Clear"/>
		Public Sub Add(ByVal command As Command)
			' While nothing is undone (no current command) the command is always recorded. After an
			' undo, while CanRedo is True, the command is not recorded and CommandExecuted is not
			' raised.
			If (Me.CurrentCommand Is Nothing) OrElse Not Me.CanRedo() Then
				Me.m_CommandStack.Add(command)
				RaiseEvent CommandExecuted(Me, EventArgs.Empty)
			End If
		End Sub

		''' <summary>
		''' <para>Removes the specified command from the list of commands.</para>
		''' </summary>
		''' <param name="command">The <see cref="Command"/> object to remove.</param>
		Public Sub Remove(ByVal command As Command)
			If m_CommandStack.Contains(command) Then
				m_CommandStack.Remove(command)
			End If
		End Sub

		''' <summary>
		''' <para>Removes a specified command and all commands that occur after it.</para>
		''' </summary>
		Public Sub RemoveFrom(ByVal command As Command)

			' Matches by reference, not Equals, and stops at the first match.
			Dim index As Integer = -1, i As Integer = 0

			Do While (i < Me.m_CommandStack.Count) AndAlso (index = -1)
				If (Me.m_CommandStack(i) Is command) Then
					index = i
				End If
				i = (i + 1)
			Loop

			If index <> -1 Then
				' Removes from the end down to the match, so earlier indices stay valid. Example:
				' with five commands and a match at 2, this removes 4, 3 and 2 and leaves two.
				' CurrentCommand is left as it was.
				For i = (m_CommandStack.Count - 1) To index Step -1
					m_CommandStack.RemoveAt(i)
				Next
			End If

		End Sub

		''' <summary>
		''' <para>Undoes an action.</para>
		''' </summary>
		''' <seealso cref="CurrentCommand"/>
		''' <seealso cref="Redo"/>
		Public Sub Undo()
			Dim index As Integer

			' With an empty list the index becomes -1 and the indexer throws, so check CanUndo
			' first.
			If Me.CurrentCommand Is Nothing Then

				Try
					index = Me.CommandsStackLenght - 1
				Catch
					index = 0
				End Try

				_CurrentCommand = m_CommandStack(index)
			Else

				' Each call steps one place toward the start. At the first entry, or when
				' CurrentCommand is no longer listed, nothing is undone.
				index = Me.Commands.IndexOf(Me.CurrentCommand)
				If (index = -1) OrElse (index = 0) Then
					Return
				End If
				_CurrentCommand = m_CommandStack(index - 1)
			End If

			Me.CurrentCommand.Undo()
		End Sub

		''' <summary>
		''' <para>Redoes an action.</para>
		''' </summary>
		''' <seealso cref="CurrentCommand"/>
		''' <seealso cref="Undo"/>
		Public Sub Redo()
			Dim index As Integer

			If Me.CurrentCommand Is Nothing Then
				' With no current command nothing is undone, so there is nothing to redo.
				Return
			Else
				' CurrentCommand is the oldest undone command, so it is the one redone. If it is no
				' longer listed, IndexOf gives -1 and nothing is redone.
				index = Me.Commands.IndexOf(Me.CurrentCommand)
				If (index = -1) OrElse (index >= Me.CommandsStackLenght) Then
					Return
				End If
			End If

			Me.CurrentCommand.Redo()
			' The next command, still undone, becomes current; after the newest none is, so the
			' next Undo starts from the newest again.
			_CurrentCommand = If(index + 1 < Me.CommandsStackLenght, m_CommandStack(index + 1), Nothing)

		End Sub

		#End Region

	End Class

End Namespace
