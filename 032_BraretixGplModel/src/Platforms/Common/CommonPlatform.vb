Option Strict On

Imports System.ComponentModel
Imports System.IO
Imports System.Text
Imports System.Windows.Forms
Imports System.Xml
Imports Braretix.Gpl.Info.Odm
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Services

Namespace Platforms.Common

	''' <summary>
	''' Platform that keeps the project file, internal points and reference files as database files
	''' on the device, through IDatabaseFileService.
	''' </summary>
	Public MustInherit Class CommonPlatform
		Inherits Platform

		Private Const ReferenceInformationFileName As String = "GPI_References"

		Public Const UnsupportedResourceConfigurationFormattedText As String = "The Resource '{0}' is configured for '{1}', '{2}' does not support this configuration."
		Public Const UncompatibleFloatingPairFormattedText As String = "For a Floating Output, both outputs must be assigned to the same I/O module."
		Public Const NewNumberOutOfRangeFormattedText As String = "Resource '{0}': The new number '{1}' is out of range [min: {2}, max: {3}]."
		Public Const MoreThanOneAssignSameNumberFormattedText As String = "More than one '{0}' cannot be assigned the same resource number '{1}'."
		Public Const SwapOnlyForExistingResourcesFormattedText As String = "The following resource number{2} can only be swaped between existing resources:{0}{0}" &
																		   "{1}"
		Public Const ResourceNumberInUseFormattedText As String = "The new number{2} that {3} being requested {3} already in use:{0}{0}" &
																  "{1}{0}{0}" &
																  "{4} configuration will be lost, would you like to continue?"
		Public Const CommandableConflictFormattedText As String = "These objects cannot be swapped.{0}{0}" &
																  " '{1} {2}' is a commandable value, '{1} {3}' is a non-commandable value and the alarm's configuration cannot be transferred to non-commandable resource."
		Public Const ResourceTypeConflictFormattedText As String = "These objects cannot be swapped.{0}{0}" &
																   "'{1}' is {2}, '{3}' is {4}."

		''' <summary>
		''' Gets the device that was configured by this platform.
		''' </summary>
		Public Shadows ReadOnly Property Device As IDevice
			Get
				Return MyBase.Device
			End Get
		End Property

		Protected Sub New(ByVal device As IDevice, ByVal synchronizingObject As ISynchronizeInvoke)
			MyBase.New(device, synchronizingObject)

			' Only a Braretix.Network.Data.Device with DatabaseFiles is reinitialized here. Other
			' IDevice types are left as they are.
			If TypeOf Me.Device Is Braretix.Network.Data.Device AndAlso DirectCast(Me.Device, Braretix.Network.Data.Device).DatabaseFiles IsNot Nothing Then
				DirectCast(Me.Device, Braretix.Network.Data.Device).DatabaseFiles.Reinitialize()
			End If
		End Sub

#Region "Platform Implementation"


		''' <summary>
		''' Reads and returns the existing project file data on the server.
		''' </summary>
		''' <returns>The project file data.</returns>
		Protected Overrides Function ReadProjectDataFromServer() As Byte()
			' The current file name wins if it exists. Otherwise legacy names are read in order
			' and the first non-empty data is returned. Nothing means no project is stored.
			If IsDatabaseFileExists(Device, GetProjectFilename()) Then
				Return ReadDatabaseFile(Device, GetProjectFilename())
			Else
				For Each oldProjectFilename As String In GetLegacyProjectFilenames()
					Dim data As Byte() = ReadDatabaseFile(Device, oldProjectFilename)
					If data IsNot Nothing AndAlso data.Length > 0 Then
						Return data
					End If
				Next

				Return Nothing
			End If
		End Function

		''' <summary>
		''' Gets the default project filename.
		''' </summary>
		''' <returns>The default project filename.</returns>
		Protected Overrides Function GetDefaultProjectFilename() As String
			' Returns empty when the device has no "deviceApplication" property or no matching
			' file exists. The value is used as a GetFiles search pattern over all subfolders of
			' CodeLibrary\<company>. GetFiles does not guarantee the order of results, so with
			' several matches the file chosen is not defined.
			If TypeOf Device IsNot ICustomPropertyProvider Then
				Return String.Empty
			End If

			Dim deviceApplication As String = CType(Device, ICustomPropertyProvider).GetCustomPropertyValue("deviceApplication")
			If String.IsNullOrEmpty(deviceApplication) Then
				Return String.Empty
			End If

			Dim codeLibraryDir As String = IO.Path.Combine(Application.StartupPath, "CodeLibrary")
			codeLibraryDir = IO.Path.Combine(codeLibraryDir, OdmInfo.CompanyCodeLibraryName)

			Dim codeLibrary() As String = {}
			If IO.Directory.Exists(codeLibraryDir) Then
				codeLibrary = IO.Directory.GetFiles(codeLibraryDir, deviceApplication, IO.SearchOption.AllDirectories)
			End If

			If codeLibrary.Length > 0 Then
				Return codeLibrary(0)
			Else
				Return String.Empty
			End If
		End Function

		''' <summary>
		''' Writes the project file data to the server.
		''' </summary>
		''' <param name="data">The project file data.</param>
		Protected Overrides Sub WriteProjectDataToServer(ByVal data As Byte())
			' The new file is written before legacy files are deleted, so an exception during the
			' write leaves the old copies in place.
			WriteDatabaseFile(Device, GetProjectFilename(), data)

			'' Always delete legacy file (but don't create a new one either.)
			For Each oldProjectFilename As String In GetLegacyProjectFilenames()
				' Skips a legacy name equal to the current one, so the file just written is not
				' deleted.
				If Not oldProjectFilename.Equals(GetProjectFilename()) AndAlso IsDatabaseFileExists(Device, oldProjectFilename) Then
					DeleteDatabaseFile(Device, oldProjectFilename)
				End If
			Next
		End Sub

		Private Function GetProjectFilename() As String
			Dim filename As String = "Project" + OdmInfo.ProjectSaveExtension

			Dim databaseFileService As IDatabaseFileService = Device.GetService(Of IDatabaseFileService)()
			If databaseFileService IsNot Nothing Then
				For Each invalidChar As Char In databaseFileService.GetInvalidFilenameChars()
					' Each invalid character reported by the service becomes "_". With no service,
					' the name is used unchanged.
					filename = filename.Replace(invalidChar, "_")
				Next
			End If

			Return filename
		End Function

		''' <summary>
		''' Returns one or more legacy project filenames without extensions. The preferred name should be placed before.
		''' This allows implementations to save the file under newer name, thus, automatically deleting old files.
		''' </summary>
		''' <returns>An existing project filename or values for new project file.</returns>
		Protected Overridable Function GetLegacyProjectFilenames() As String()
			Return {}
		End Function

		''' <summary>
		''' Saves the internal points to the server.
		''' </summary>
		''' <param name="project">The project to save.</param>
		Protected Overrides Sub SaveInternalPoints(ByVal project As Project)
			Dim writer As ResourceWriter = CreateInternalPointsResourceWriter(project)
			' A platform without internal points returns Nothing. In that case no file is written
			' and no legacy file is deleted.
			If writer Is Nothing Then
				Exit Sub
			End If

			' Stored as UTF-8 bytes. Encoding.UTF8.GetBytes adds no byte order mark.
			WriteDatabaseFile(Device, GetInternalPointsFilename(), System.Text.Encoding.UTF8.GetBytes(writer.ToXml()))

			'' Always delete legacy file.
			For Each oldInternalPointFilename As String In GetLegacyInternalPointsFilenames()
				If IsDatabaseFileExists(Device, oldInternalPointFilename) Then
					DeleteDatabaseFile(Device, oldInternalPointFilename)
				End If
			Next
		End Sub

		''' <summary>
		''' Creates a <see cref="ResourceWriter"/> to save the internal points to the server.
		''' </summary>
		''' <param name="project">The project to get the internal points from.</param>
		''' <returns>The <see cref="ResourceWriter"/> instance or Nothing.</returns>
		Protected Overridable Function CreateInternalPointsResourceWriter(ByVal project As Project) As ResourceWriter
			Return Nothing
		End Function

		''' <summary>
		''' Gets the internal points filename.
		''' </summary>
		''' <returns>The internal points filename.</returns>
		Protected Overridable Function GetInternalPointsFilename() As String
			Dim filename As String = "InternalPoints.xml"

			Dim databaseFileService As IDatabaseFileService = Device.GetService(Of IDatabaseFileService)()
			If databaseFileService IsNot Nothing Then
				For Each invalidChar As Char In databaseFileService.GetInvalidFilenameChars()
					filename = filename.Replace(invalidChar, "_")
				Next
			End If

			Return filename
		End Function

		''' <summary>
		''' Gets the legacy internal points filenames. It is preferred to use 
		''' <see cref="CreateInternalPointsResourceWriter"/> then list the legacy
		''' filenames to be able to delete them in <see cref="SaveInternalPoints"/>.
		''' </summary>
		''' <returns>The filenames to delete if existing.</returns>
		Protected Overridable Function GetLegacyInternalPointsFilenames() As String()
			Return {}
		End Function


		''' <summary>
		''' Gets a xml document containing the list of references.
		''' </summary>
		''' <returns>The xml document with the references information.</returns>
		Public Overrides Function GetReferencesXmlDocument() As XmlDocument
			Dim referencesDocument As XmlDocument = Nothing

			Try
				' Reference data lives in this Device's database files, as the project does. Any read or XML
				' parse failure is ignored and handled by the fallback below.
				Dim databaseFileService As IDatabaseFileService = Device.GetService(Of IDatabaseFileService)()
				If (databaseFileService IsNot Nothing) AndAlso databaseFileService.FileExists(Device, ReferenceInformationFileName) Then
					referencesDocument = New XmlDocument()
					' Decoded as UTF-16 (Encoding.Unicode), matching the encoding used in
					' SaveReferenceInformationDocument.
					referencesDocument.LoadXml(Encoding.Unicode.GetString(databaseFileService.ReadFile(Device, ReferenceInformationFileName)))
				End If
			Catch ex As Exception
			End Try

			If referencesDocument Is Nothing Then
				referencesDocument = New XmlDocument()
				' The fallback is an empty document whose root element is named GPI_References.
				referencesDocument.AppendChild(referencesDocument.CreateElement(ReferenceInformationFileName))
			End If

			Return referencesDocument
		End Function


		Protected Overrides Sub SaveReferenceFile(ByVal reference As ExtensionReference)
			Dim filename As String = reference.GetValidExtensionName

			Dim databaseFileService As IDatabaseFileService = Device.GetService(Of IDatabaseFileService)()
			databaseFileService.WriteFile(Device, filename, reference.Data)
		End Sub

		Protected Overrides Sub SaveReferenceInformationDocument(ByVal referenceDocument As XmlDocument)
			Dim databaseFileService As IDatabaseFileService = Device.GetService(Of IDatabaseFileService)()
			' Must stay Encoding.Unicode so GetReferencesXmlDocument can decode it.
			databaseFileService.WriteFile(Device, ReferenceInformationFileName, Encoding.Unicode.GetBytes(referenceDocument.InnerXml))
		End Sub

		Public Overrides Function GetReferenceFileData(ByVal reference As ExtensionReferenceBase) As Byte()
			Dim filename As String = reference.GetValidExtensionName

			Dim databaseFileService As IDatabaseFileService = Device.GetService(Of IDatabaseFileService)()
			Return databaseFileService.ReadFile(Device, filename)
		End Function


		''' <summary>
		''' The service is taken from this platform's Device but applied to obj. This and the three
		''' helpers below throw InvalidOperationException when the device has no database file
		''' service.
		''' </summary>
		Public Function ReadDatabaseFile(ByVal obj As INetworkObject, ByVal filename As String) As Byte()
			Dim databaseFileService As IDatabaseFileService = Device.GetService(Of IDatabaseFileService)()
			If databaseFileService Is Nothing Then
				Throw New InvalidOperationException("The device doesn't support database files.")
			End If

			Return databaseFileService.ReadFile(obj, filename)
		End Function

		Public Sub WriteDatabaseFile(ByVal obj As INetworkObject, ByVal filename As String, ByVal data As Byte())
			Dim databaseFileService As IDatabaseFileService = Device.GetService(Of IDatabaseFileService)()
			If databaseFileService Is Nothing Then
				Throw New InvalidOperationException("The device doesn't support database files.")
			End If

			databaseFileService.WriteFile(obj, filename, data)
		End Sub

		Public Sub DeleteDatabaseFile(ByVal obj As INetworkObject, ByVal filename As String)
			Dim databaseFileService As IDatabaseFileService = Device.GetService(Of IDatabaseFileService)()
			If databaseFileService Is Nothing Then
				Throw New InvalidOperationException("The device doesn't support database files.")
			End If

			databaseFileService.DeleteFile(obj, filename)
		End Sub

		Public Function IsDatabaseFileExists(ByVal obj As INetworkObject, ByVal filename As String) As Boolean
			Dim databaseFileService As IDatabaseFileService = Device.GetService(Of IDatabaseFileService)()
			If databaseFileService Is Nothing Then
				Throw New InvalidOperationException("The device doesn't support database files.")
			End If

			Return databaseFileService.FileExists(obj, filename)
		End Function

#End Region

	End Class

End Namespace
