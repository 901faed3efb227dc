Imports System.IO
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization
	''' <summary>
	''' Provides prcessing information about the batch request to be handled and how to handle the upload binary file.
	''' </summary>
	Public Class BatchEntryInfo

#Region "Public properties"

#Region "JsonRequestEntry"

		Private _JsonRequestEntry As JObject
		''' <summary>
		''' The json entry to be processed.
		''' </summary>
		Public ReadOnly Property JsonRequestEntry() As JObject
			Get
				Return _JsonRequestEntry
			End Get
		End Property

#End Region

#Region "File"
		''' <summary>
		''' Nothing for entries created with the single-argument constructor, meaning no file goes
		''' with the JSON entry.
		''' </summary>
		Private _File As Byte()
		''' <summary>
		''' The Byte() read from the file path provided to be subsequentlly uploaded to the node.
		''' The End point, is propably expecting for the file to be send as multipar part form.
		''' </summary>
		Public ReadOnly Property File() As Byte()
			Get
				Return _File
			End Get
		End Property
#End Region

#Region "FilePath"
		Private _FilePath As String
		''' <summary>
		''' This property is used to identify on filesystem the information concerning the file path that should be uploaded onto the node.
		''' Present for information purpose only.
		''' </summary>
		Public ReadOnly Property FilePath() As String
			Get
				Return _FilePath
			End Get
		End Property
#End Region

#End Region
#Region "Ctors"

		Public Sub New(jsonRequestEntry As JObject)
			' No file: File and FilePath stay Nothing.
			MyClass.New(jsonRequestEntry, Nothing, Nothing)
		End Sub

		Public Sub New(jsonRequestEntry As JObject, ByVal [file] As Byte(), filePath As String)
			Me._JsonRequestEntry = jsonRequestEntry
			' The array is kept by reference, not copied, so later changes by the caller show
			' through File.
			Me._File = [file]
			Me._FilePath = filePath
		End Sub

#End Region

	End Class
End Namespace
