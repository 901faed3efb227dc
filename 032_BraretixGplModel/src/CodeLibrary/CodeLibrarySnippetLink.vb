Option Strict On
Option Explicit On


Imports Braretix.Shared.Consts
Imports Model_Strings = Braretix.Gpl.Model.My.Resources.Model_Strings

Namespace CodeLibrary

	''' <summary>
	''' Defines the type of CodeLibraryNode corresponding to a snippet.
	''' </summary>
	''' <remarks></remarks>
	Public Class CodeLibrarySnippetLink
		Inherits CodeLibrarySnippet

#Region "Fields"

		Private m_FileName As String
		''' <summary>
		''' True only during MyBase.MoveTo, so the overridden Remove it calls keeps the file that
		''' was just moved.
		''' </summary>
		Private m_Moving As Boolean
		   
#End Region

#Region "Properties"

		''' <summary>
		''' Gets the name of the file containing the Snippet object on the hard drive.
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		Public ReadOnly Property FileName() As String
			Get
				Return m_FileName
			End Get
		End Property

		Public Overrides ReadOnly Property Path() As String
			Get
				' Before the first attach, FileName is still the full path given to the
				' constructor, so the file is reachable. After a detach it is only the bare name.
				If Parent Is Nothing Then
					Return FileName
				Else
					Return MyBase.Path & IO.Path.GetExtension(m_FileName)
				End If
			End Get
		End Property

		''' <summary>
		''' Gets an instance of a CodeSnippet object using the CodeLibraryStreamManager.
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
        Public Overrides ReadOnly Property Snippet() As CodeSnippetPlaceHolder
            Get
                ' Opens the file through CodeLibraryStreamManager on every read.
                Return CodeLibraryStreamManager.Instance.OpenSnippet(Path)
            End Get
        End Property

#End Region


#Region "Constructor"

		''' <summary>
		''' Creates a CodeLibrarySnippetLink for the specified file name.
		''' </summary>
		''' <param name="fileName">The file that will be represented by the CodeLibrarySnippetLink object.</param>
		''' <remarks></remarks>
		Public Sub New(ByVal fileName As String)
			MyBase.New(IO.Path.GetFileNameWithoutExtension(fileName))
			' Unlike the project link, the full path is kept until OnSetParentNode trims it on
			' attach.
			m_FileName = fileName

		End Sub


#End Region
		
#Region "Overridden Methods"

		''' <summary>
		''' Renames a Code Library Snippet.
		''' </summary>
		''' <param name="newName">New name to assign to the codeLibrarySnippetLink object.</param>
		''' <remarks></remarks>
		Public Overrides Sub Rename(ByVal newName As String)
			' The test ignores case, so a case-only rename does nothing. All checks throw before
			' the node is changed.
			If Not String.Equals(newName, Name, StringComparison.InvariantCultureIgnoreCase) Then
				Dim oldPath As String = Path
				Dim newPath As String = IO.Path.Combine(Parent.Path, newName)

				newPath = newPath & IO.Path.GetExtension(FileName)

				If IO.File.Exists(newPath) Then
					Throw New IO.IOException(Model_Strings.CodeLibrarySnippetLink_Rename_FileException)
				End If

				If IO.File.Exists(oldPath) Then
					My.Computer.FileSystem.RenameFile(oldPath, IO.Path.GetFileName(newPath))
				Else
					Throw New IO.IOException(String.Format(Model_Strings.CodeLibrarySnippetLink_FileDoesNotExist, Path))
				End If

				m_FileName = IO.Path.GetFileName(newPath)

				MyBase.Rename(newName)
            End If

		End Sub

		Public Overrides Sub Remove()
			Try
				' m_Moving keeps the file that MoveTo has just moved; the Finally block detaches
				' the node even when the delete throws.
				If Not m_Moving AndAlso IO.File.Exists(Path) Then
					My.Computer.FileSystem.DeleteFile(Path, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.SendToRecycleBin)
				End If

			Finally
				MyBase.Remove()
			End Try
		End Sub


		Public Overrides Sub MoveTo(ByVal newNode As CodeLibraryNode)

			' The file keeps its name in the target folder. A failed move throws before the tree
			' changes.
			Dim newPath As String = IO.Path.Combine(If(newNode Is Nothing, Me.CodeLibrary.Path, newNode.Path), IO.Path.GetFileName(FileName))

			If IO.File.Exists(Path) Then
				IO.File.Move(Path, newPath)
				m_FileName = IO.Path.GetFileName(newPath)
			Else
				Throw New IO.IOException(String.Format(Model_Strings.CodeLibrarySnippetLink_FileDoesNotExist, Path))
			End If

			m_Moving = True
			MyBase.MoveTo(newNode)
			m_Moving = False

		End Sub

		''' <summary>
		''' Runs on attach and on detach. Repeating it is harmless, since a bare name stays as is,
		''' e.g. "C:\Lib\A\Loop.spt" becomes "Loop.spt".
		''' </summary>
		Protected Overrides Sub OnSetParentNode()

			MyBase.OnSetParentNode()
			m_FileName = IO.Path.GetFileName(m_FileName)

		End Sub

		Public Overrides Function Clone() As CodeLibraryNode

			' FileName may still be a full path if this link was never attached; the clone trims
			' it once it is added.
			Dim link As CodeLibrarySnippetLink = New CodeLibrarySnippetLink(FileName)

			For Each node As CodeLibraryNode In Nodes
				link.Nodes.Add(node.Clone())
			Next

			Return link
		End Function


		Public Overrides Function CopyTo(ByVal intoNode As CodeLibraryNode) As CodeLibraryNode

			Dim copy As CodeLibrarySnippetLink = DirectCast(Clone(), CodeLibrarySnippetLink)

			' IO.File.Copy throws if the target file already exists, so the copy node is added only
			' after the file copy has succeeded.
			IO.File.Copy(Path, IO.Path.Combine(intoNode.Path, IO.Path.GetFileName(FileName)))

			intoNode.Nodes.Add(copy)

			Return copy

		End Function

#End Region


	End Class

End Namespace
