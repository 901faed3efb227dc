Imports System.IO
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Shared.Tools
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization
	''' <summary>
	''' Regroups the Data/ZipEntries to create the final archive.
	''' </summary>
	Public Class IP2ConfigurationRequestArchiveInfo
		Implements IDisposable

#Region "Properties"

		Private _Data As JObject
		Public ReadOnly Property Data() As JObject
			Get
				Return _Data
			End Get
		End Property

		''' <summary>
		''' Kept by reference. Dispose disposes each entry's stream and empties this list, which is
		''' the same list the caller passed in.
		''' </summary>
		Private _ZipEntries As List(Of IZipEntry)
		Public ReadOnly Property ZipEntries() As List(Of IZipEntry)
			Get
				Return _ZipEntries
			End Get
		End Property

		Private _RequestEntryIdMap As Dictionary(Of IP2ConfigurationRequest, String)
		Public ReadOnly Property RequestEntryIdMap() As Dictionary(Of IP2ConfigurationRequest, String)
			Get
				Return _RequestEntryIdMap
			End Get
		End Property

#End Region

#Region "Ctors"

		''' <summary>
		''' Creates a new instance of the <see cref="IP2ConfigurationRequestArchiveInfo"/> class.
		''' </summary>
		''' <param name="data">The json token that corresponds to the request in a zipped format that can be sent/treated by the Synchronizer.</param>
		''' <param name="zipEntries">The entries corresponding to resources that needs to be added into this zipped data (discovered scripts, static files from ipaf...).</param>
		''' <param name="requestEntryIdMap">A dictionary that maps IP2ConfigurationRequest to entry ID in the json data.</param>
		Public Sub New(data As JObject, zipEntries As List(Of IZipEntry), requestEntryIdMap As Dictionary(Of IP2ConfigurationRequest, String))
			Me._Data = data
			Me._ZipEntries = zipEntries
			Me._RequestEntryIdMap = requestEntryIdMap
		End Sub

		''' <summary>
		''' Once disposed, the entries' streams are closed. A second call finds an empty list and
		''' does nothing. Data and RequestEntryIdMap are left untouched.
		''' </summary>
		Public Sub Dispose() Implements IDisposable.Dispose
			'
			'	Once this object is disposed, IzipEntry cannot be used anymore since the associated stream is then disposed and closed.
			'
			If ZipEntries IsNot Nothing Then
				For Each entry As IZipEntry In ZipEntries
					entry.Stream.Dispose()
				Next
				ZipEntries.Clear()
			End If
			GC.SuppressFinalize(Me)
		End Sub

#End Region

	End Class
End Namespace
