Option Strict On
Option Explicit On


Imports Braretix.Shared.Consts
Imports Model_Strings = Braretix.Gpl.Model.My.Resources.Model_Strings

Namespace CodeLibrary

	''' <summary>
	''' Defines the type of CodeLibraryNode corresponding to a projectLink.
    ''' Project Link is a project placed in the code library.
	''' </summary>
	''' <remarks></remarks>
	Public Class CodeLibraryProjectLink
		Inherits CodeLibraryProject

#Region "Fields"

		''' <summary>
		''' A bare file name. Path uses only its extension, while the base name always comes from
		''' Name.
		''' </summary>
		Private m_FileName As String
		''' <summary>
		''' True only during MyBase.MoveTo, so the overridden Remove it calls keeps the file that
		''' was just moved.
		''' </summary>
		Private m_Moving As Boolean

#End Region	'Fields

#Region "Properties"

		''' <summary>
		''' Gets the name of the file containing the project on the hard drive.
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
				' E.g. parent "C:\Lib\A", Name "Demo", file "Demo.gpi" gives "C:\Lib\A\Demo.gpi";
				' a detached link gives "Demo.gpi".
				Return MyBase.Path & IO.Path.GetExtension(m_FileName)
			End Get
		End Property


        Public Overrides ReadOnly Property Project() As Project
            Get
                ' Loads from disk on every read; nothing is cached here.
                Return Braretix.Gpl.Model.Project.FromFile(Path)
            End Get
        End Property

#End Region


#Region "Constructor"

		''' <summary>
		''' Creates a CodeLibraryProjectLink for the specified file name.
		''' </summary>
		''' <param name="fileName">The file that will be represented by the CodeLibraryProjectLink object.</param>
		''' <remarks></remarks>
		Public Sub New(ByVal fileName As String)
			' The directory part of fileName is dropped; the location comes only from the parent
			' chain.
			MyBase.New(IO.Path.GetFileNameWithoutExtension(fileName))
			m_FileName = IO.Path.GetFileName(fileName)

		End Sub

#End Region


#Region "Overridden Methods"

		''' <summary>
		''' Renames a Code Library Project.
		''' </summary>
		''' <param name="newName">New name to assign to the CodeLibraryProject object.</param>
		''' <remarks></remarks>
		Public Overrides Sub Rename(ByVal newName As String)

			' The test ignores case, so a rename that changes only letter case does nothing, on
			' disk or in memory.
			If Not String.Equals(newName, Name, StringComparison.InvariantCultureIgnoreCase) Then
				Dim oldPath As String = Path
				Dim newPath As String = IO.Path.Combine(Parent.Path, newName)

				newPath = newPath & IO.Path.GetExtension(FileName)

				' Checked first so an existing file is never overwritten. Every failure throws
				' before the node is changed.
				If IO.File.Exists(newPath) Then
					Throw New IO.IOException(Model_Strings.CodeLibraryProjectLink_Rename_FileException)
				End If

				If IO.File.Exists(oldPath) Then
					My.Computer.FileSystem.RenameFile(oldPath, IO.Path.GetFileName(newPath))
				Else
					Throw New IO.IOException(String.Format(Model_Strings.CodeLibraryProjectLink_FileDoesNotExist, oldPath))
				End If

				' The name is updated only after the disk rename has succeeded.
				m_FileName = IO.Path.GetFileName(newPath)

				MyBase.Rename(newName)
            End If

		End Sub

		Public Overrides Sub Remove()
			Try
				If Not m_Moving AndAlso IO.File.Exists(Path) Then
					My.Computer.FileSystem.DeleteFile(Path, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.SendToRecycleBin)
				End If

			Finally
				MyBase.Remove()
			End Try
		End Sub


		Public Overrides Sub MoveTo(ByVal newNode As CodeLibraryNode)

			' The file keeps its name in the target folder. It is moved before the tree changes,
			' so a failed move leaves the tree unchanged.
			Dim newPath As String = IO.Path.Combine(If(newNode Is Nothing, Me.CodeLibrary.Path, newNode.Path), IO.Path.GetFileName(FileName))

			If IO.File.Exists(Path) Then
				IO.File.Move(Path, newPath)
				m_FileName = IO.Path.GetFileName(newPath)
			Else
				Throw New IO.IOException(String.Format(Model_Strings.CodeLibraryProjectLink_FileDoesNotExist, Path))
			End If

			m_Moving = True
			MyBase.MoveTo(newNode)
			m_Moving = False

		End Sub

		Public Overrides Function Clone() As CodeLibraryNode

			' The clone has no location of its own until it is added, since FileName is a bare
			' name here.
			Dim link As CodeLibraryProjectLink = New CodeLibraryProjectLink(FileName)

			For Each node As CodeLibraryNode In Nodes
				link.Nodes.Add(node.Clone())
			Next

			Return link

		End Function


		Public Overrides Function CopyTo(ByVal intoNode As CodeLibraryNode) As CodeLibraryNode

			Dim copy As CodeLibraryProjectLink = DirectCast(Clone(), CodeLibraryProjectLink)

			' IO.File.Copy does not overwrite, so it throws when the target file exists. The
			' copy node is added only after the file copy has succeeded.
			IO.File.Copy(Path, IO.Path.Combine(intoNode.Path, FileName))

			intoNode.Nodes.Add(copy)

			Return copy

		End Function

#End Region


	End Class


End Namespace
