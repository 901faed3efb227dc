Option Strict On
Option Explicit On


Imports Braretix.Shared.Consts
Imports Model_Strings = Braretix.Gpl.Model.My.Resources.Model_Strings

Namespace CodeLibrary

	''' <summary>
	''' Defines the type of CodeLibraryNode corresponding to a folder.
	''' </summary>
	''' <remarks></remarks>
       Public Class CodeLibraryFolder
           Inherits CodeLibraryNode

#Region "Constructor"

		Public Sub New()
			
		End Sub

		''' <summary>
		''' Creates a new instance of CodeLibraryFolder with the specified name.
		''' </summary>
		''' <param name="name">The name of the code library folder.</param>
		''' <remarks></remarks>
		Public Sub New(ByVal name As String)
			MyBase.New(name)

		End Sub


#End Region

#Region "Overridden Methods"

		''' <summary>
		''' Renames a Code Library Folder
		''' </summary>
		''' <param name="newName">New name to assign to the CodeLibraryFolder object.</param>
		''' <remarks></remarks>
		Public Overrides Sub Rename(ByVal newName As String)

			' A folder without a parent is not renamed at all, neither on disk nor in memory.
			If Parent IsNot Nothing Then
				Dim oldPath As String = Path
				Dim newPath As String = IO.Path.Combine(Parent.Path, newName)

				' RenameDirectory takes a bare name, not a path. A missing old folder makes the
				' target get created. When the target already exists, nothing changes on disk but
				' the node still takes the new name.
				If IO.Directory.Exists(oldPath) AndAlso Not IO.Directory.Exists(newPath) Then
					My.Computer.FileSystem.RenameDirectory(oldPath, newName)
				ElseIf Not IO.Directory.Exists(newPath) Then
					IO.Directory.CreateDirectory(newPath)
				End If

			    MyBase.Rename(newName)
            End If

		End Sub

		Public Overrides Sub Remove()
			' The Finally block detaches the node even when the delete throws.
			Try
				If IO.Directory.Exists(Path) Then
					My.Computer.FileSystem.DeleteDirectory(Path, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.SendToRecycleBin)
				End If
			Finally
				MyBase.Remove()
			End Try
		End Sub


		Public Overrides Sub MoveTo(ByVal newNode As CodeLibraryNode)

			Dim oldPath As String = Path
			Dim newPath As String = IO.Path.Combine(If(newNode Is Nothing, Me.CodeLibrary.Path, newNode.Path), Name)

			' The old path is gone after the move, so the overridden Remove reached through
			' MyBase.MoveTo finds nothing to delete. If the move throws, the tree is unchanged.
			My.Computer.FileSystem.MoveDirectory(oldPath, newPath)

			MyBase.MoveTo(newNode)

		End Sub

		Public Overrides Function Clone() As CodeLibraryNode

			' Copies names and structure only. The clone and its children are unattached until
			' added somewhere.
			Dim folder As CodeLibraryFolder = New CodeLibraryFolder(Name)

			For Each node As CodeLibraryNode In Nodes
				folder.Nodes.Add(node.Clone)
			Next

			Return folder
		End Function


		Public Overrides Function CopyTo(ByVal intoNode As CodeLibraryNode) As CodeLibraryNode

			Dim copy As CodeLibraryFolder = DirectCast(Clone(), CodeLibraryFolder)

			' The copy node is added only after the directory copy has succeeded.
			My.Computer.FileSystem.CopyDirectory(Path, IO.Path.Combine(intoNode.Path, Name))

			intoNode.Nodes.Add(copy)

			Return copy

		End Function

#End Region

	End Class

End Namespace
