' Restores an extension assembly from zip-compressed bytes. LoadFromData keeps the bytes in Data
' and decompresses them into a file named after AssemblyLocation's file name but placed in
' WorkingFolder.
Imports System.IO
Imports Braretix.Shared.Tools.CompressionTools
Imports Braretix.Shared.Argument.Validation.DBC

Public Class MissingExtensionReference
    Inherits ExtensionReferenceBase

    Private m_WorkingFolder As String
    Public ReadOnly Property WorkingFolder As String
        Get
            Return Me.m_WorkingFolder
        End Get
    End Property

    Public Sub New(ByVal assemblyLocation As String, ByVal workingFolder As String)
        MyBase.New(assemblyLocation)
        Me.m_WorkingFolder = workingFolder

    End Sub

    Public Sub LoadFromData(ByVal zippedData As Byte())
        Me.Data = zippedData
        Dim assemblyLocation As String = Path.Combine(WorkingFolder, Path.GetFileName(Me.AssemblyLocation))

        Using memStream As New MemoryStream(Me.Data)
            ' FileMode.Create overwrites an existing file of that name; the working folder must
            ' already exist or FileStream throws.
            Using fileStream As New FileStream(assemblyLocation, FileMode.Create)
                DecompressZippedStream(memStream, fileStream)
            End Using
        End Using
    End Sub


End Class
