' Builds a file's output path from a base directory, a display name and the base class's
' Extension, rather than storing one full path. Assigning OutputFileName splits the given path
' into directory and name without extension, so reading it back always uses Extension; for
' example, setting D:\out\a.txt gives D:\out with a plus Extension. The four-argument constructor
' also records InputBaseDirectory, which SnippetFileInfo uses to mirror input subfolders under
' OutputBaseDirectory.
Imports System.IO

Namespace Lexicon
    Public Class FolderBasedOutputFileInfo
        Inherits FileInfo

        Public Property Tag As Object
        Public Property OutputBaseDirectory As String
        Public Property OutputFileDisplayName As String
        Public Property OutputFileOverrides As Boolean
        Public Property InputBaseDirectory As String

        Public Overrides Property OutputFileName As String
            Get
                Return IO.Path.Combine(OutputBaseDirectory, String.Format("{0}.{1}", OutputFileDisplayName, Extension))
            End Get
            Set(value As String)
                OutputBaseDirectory = IO.Path.GetDirectoryName(value)
                OutputFileDisplayName = IO.Path.GetFileNameWithoutExtension(value)
            End Set
        End Property

        Public Sub New(name As String, outputDisplayName As String, outputBaseDirectory As String, inputBaseDirectory As String)
            MyBase.New(name)
            Me.OutputBaseDirectory = outputBaseDirectory
            Me.OutputFileDisplayName = outputDisplayName
            Me.InputBaseDirectory = inputBaseDirectory
        End Sub

        Public Sub New(inputFileName As String, outputFileName As String)
            MyBase.New(inputFileName)
            Me.OutputBaseDirectory = IO.Path.GetDirectoryName(outputFileName)
            Me.OutputFileDisplayName = IO.Path.GetFileNameWithoutExtension(outputFileName)
        End Sub

        Public Sub New(inputFileName As String)
            MyBase.New(inputFileName)
            ' With both parts empty, the output path is just the display name joined with
            ' Extension.
            Me.OutputBaseDirectory = String.Empty
            Me.OutputFileDisplayName = String.Empty
        End Sub

    End Class
End Namespace
