Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Shared.Runtime
Imports System.IO

Namespace Lon.Drf
''' <summary>
''' Represents a file system catalog containing a set of XML DRFs files.
''' </summary>
Friend Class XmlCatalog
    Inherits DrfCatalog

#Region "Private constants"
    ''' <summary>
    ''' Gets the XML DRF files extension.
    ''' </summary>
    Private Const FileExtension As String = ".xml"
#End Region

#Region "Private data"
    ''' <summary>
    ''' The file path expression that takes into account the file extension.
    ''' </summary>
    Private Shared ReadOnly FileFilterExpression As String = String.Format("*{0}", FileExtension)

    ''' <summary>
    ''' Folder paths are compared as exact strings, so the same folder spelled with a different case
    ''' or a trailing separator counts as a second entry.
    ''' </summary>
    Private m_FoldersToAdd As New List(Of String)

    ''' <summary>
    ''' Keyed by the full path exactly as Directory.GetFiles returned it.
    ''' </summary>
    Private m_XmlFiles As New Dictionary(Of String, IXmlDrfFile)

#End Region

#Region "Constructor"
    Public Sub New()
    End Sub
#End Region

#Region "Properties"
    ''' <see cref="DrfCatalog.Type"/>
    Public Overrides ReadOnly Property Type() As DrfCatalogSourceType
        Get
            Return DrfCatalogSourceType.Xml
        End Get
    End Property

    ''' <summary>
    ''' Gets the XML drf file corresponding to the specified path.
    ''' </summary>
    ''' <param name="filePath">Full path of the XML drf to retrieve.</param>
    ''' <value>The XML drf file corresponding to the specified path.</value>
    Default Friend ReadOnly Property XmlFiles(filePath As String) As IXmlDrfFile
        Get
            ' Throws KeyNotFoundException for a path that is not loaded.
            Return Me.m_XmlFiles(filePath)
        End Get
    End Property
#End Region

#Region "Methods"
    ''' <see cref="DrfCatalog.Initialize()"/>
    Friend Overrides Sub Initialize()
        ' Sanity check
        If DrfManager.CatalogSanityCheckEnabled AndAlso Not Directory.Exists(DrfManager.XmlDrfDirectory) Then
            Throw New DrfException($"The DRFs catalog path {DrfManager.XmlDrfDirectory} does not exist.")
        End If
        ' On Windows a three-letter pattern like "*.xml" also matches longer extensions such as
        ' ".xmlx".
        If DrfManager.CatalogSanityCheckEnabled AndAlso Directory.GetFiles(DrfManager.XmlDrfDirectory, XmlCatalog.FileFilterExpression, SearchOption.AllDirectories).Length = 0 Then
            Throw New DrfException($"The DRFs catalog {DrfManager.XmlDrfDirectory} is empty.")
        End If

        ' Open the catalog
        OpenCatalog()
        ' The standard set is looked up with the empty program id and without throwing, so a
        ' missing set shows up as Nothing here.
        If DrfManager.CatalogSanityCheckEnabled AndAlso GetFileFromProgramId(Of TypeFile)(FileScope.Standard, ProgramIdInfo.Empty, False) Is Nothing Then
            Throw New DrfException($"The standard DRF set cannot be found for catalog {DrfManager.XmlDrfDirectory}.")
        End If

    End Sub

    ''' <summary>
    ''' Opens the DRFs catalog located on the specified file system path.
    ''' </summary>
    Private Sub OpenCatalog()
        ' Close an already opened catalog
        CloseCatalog()

        ' Retrieves the XML files 
        Dim filesPath As New List(Of String)
        ' Every folder must exist at open time. Otherwise GetFiles throws after the catalog was
        ' cleared, leaving it empty.
        filesPath.AddRange(Directory.GetFiles(DrfManager.XmlDrfDirectory, XmlCatalog.FileFilterExpression, SearchOption.AllDirectories))

        ' Add all Xml file drfs present in the added folders
        For Each folder As String In m_FoldersToAdd
            ' A file reachable from two folders, such as a nested added folder, appears twice in
            ' this list.
            filesPath.AddRange(Directory.GetFiles(folder, XmlCatalog.FileFilterExpression, SearchOption.AllDirectories))
        Next

        ' Opens each XML file
        For Each path As String In filesPath
            Try
                Dim xmlDrfFile As New XmlDrfFile(path, Me)
                ' A duplicate path makes Add throw. The exception is logged and the first entry is
                ' kept. Files that fail to load are skipped the same way, so opening continues.
                m_XmlFiles.Add(path, xmlDrfFile)
            Catch ex As Exception
                ErrorManager.LogErrorBackgroundOnly(ex)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Closes the current drfs catalog.
    ''' </summary>
    Friend Sub CloseCatalog()
        ' Clears the catalog
        m_XmlFiles.Clear()
    End Sub

    ''' <see cref="DrfCatalog.AddFolders(String())"/>
    Friend Overrides Sub AddFolders(ParamArray paths() As String)
        UpdateCatalogFolders(True, paths)
    End Sub

    ''' <see cref="DrfCatalog.RemoveFolders(String())"/>
    Friend Overrides Sub RemoveFolders(ParamArray paths() As String)
        UpdateCatalogFolders(False, paths)
    End Sub

    ''' <summary>
    ''' The catalog is always reopened in Finally, even when the list did not change or an exception
    ''' was logged.
    ''' </summary>
    Private Sub UpdateCatalogFolders(isAddOperation As Boolean, ParamArray paths() As String)
        Try
            ' Update the concerned property
            For Each folder As String In paths
                If isAddOperation Then
                    If Not m_FoldersToAdd.Contains(folder) Then
                        m_FoldersToAdd.Add(folder)
                    End If
                Else
                    ' Removing a folder that was never added is a no-op.
                    If m_FoldersToAdd.Contains(folder) Then
                        m_FoldersToAdd.Remove(folder)
                    End If
                End If
            Next
        Catch ex As Exception
            ErrorManager.LogErrorBackgroundOnly(ex)
        Finally
            ' Open the new catalog
            Me.OpenCatalog()
        End Try
    End Sub

    ''' <see cref="DrfCatalog.GetAllFiles"/>
    Friend Overrides Function GetAllFiles(Of T As DrfFile)() As List(Of T)
        Dim allFiles As New List(Of T)

        For Each xmlFile In m_XmlFiles.Values
            allFiles.Add(xmlFile.GetFileImplementation(Of T))
        Next

        Return allFiles
    End Function

    ''' <see cref="DrfCatalog.GetFileFromProgramId"/>
    Friend Overrides Function GetFileFromProgramId(Of T As DrfFile)(scope As FileScope, programId As ProgramIdInfo, Optional throwError As Boolean = True) As T
        ' When several loaded files match, whichever the dictionary enumerates first is returned.
        Dim xmlFile As IXmlDrfFile = ResolveXmlFile(Of T)(scope, programId)

        If xmlFile Is Nothing Then
            If throwError Then
                Throw New DrfException("Unable to find the file of type '" & GetType(T).Name & "' having the scope '" & scope.ToString() & "' and the program id '" & programId.ToString(scope) & "'.")
            Else
                Return Nothing
            End If
        End If

        Return xmlFile.GetFileImplementation(Of T)
    End Function

    ''' <summary>
    ''' Resolves a Xml drf file from its corresponding file type, scope and program identifier.
    ''' </summary>
    ''' <typeparam name="T">Type of drf file to resolve.</typeparam>
    ''' <param name="scope">Scope of the drf to resolve.</param>
    ''' <param name="programId">Program identifier of the drf to resolve.</param>
    ''' <returns>Returns the specified XML drf file. Potentially returns Nothing.</returns>
    Private Function ResolveXmlFile(Of T As DrfFile)(scope As FileScope, programId As ProgramIdInfo) As IXmlDrfFile
        Dim fileCandidate As IXmlDrfFile = Nothing
        Dim hierarchicalResolution As Boolean = False

        If scope = FileScope.First Then
            scope = FileScope.ManufacturerDeviceClassSubclassAndModel
            ' First means search from the most specific scope and fall back toward broader ones.
            hierarchicalResolution = True
        End If

        Do
            For Each drf As IXmlDrfFile In Me.m_XmlFiles.Values
                If drf.Scope = scope AndAlso drf.ProgramId.EqualsForScope(programId, scope) Then
                    ' Match found: exit the *local* loop
                    fileCandidate = drf
                    Exit For
                End If
            Next

            ' Check the result status
            If fileCandidate IsNot Nothing Then
                ' Parent drf found: exit the *global* loop
                Exit Do
            ElseIf Not hierarchicalResolution Then
                ' A non-hierarchical search tries the given scope only once.
                Exit Do
            Else
                ' Do an extra iteration with a 'parent' scope
                scope = CType(scope - 1, FileScope)

                ' Exception: if no parent drf is found for DeviceClass or Subclass
                ' search directly for the 'Standard drf'
                If scope = FileScope.DeviceClass Or scope = FileScope.Subclass Then scope = FileScope.Standard
            End If

        Loop While scope <> FileScope.First

        ' Nothing is returned when the scope reaches First without a match.
        Return fileCandidate
    End Function

    ''' <summary>
    ''' Builds the XML drf file name corresponding to the specified scope and program identifier.
    ''' </summary>
    Friend Shared Function GetFileNameFromProgramID(fileScope As FileScope, programID As ProgramIdInfo, Optional style As XmlDrfFileNameStyle = XmlDrfFileNameStyle.DrfSetName, Optional throwError As Boolean = True) As String
        ' Initialize the name
        Dim fileName As String = String.Empty

        Try
            ' Build the file name
            Select Case style

                ' ToString("D") writes the scope as an unpadded integer, so scope 7 gives "7_...".
                Case XmlDrfFileNameStyle.ScopeAndProgram
                    ' Ex: 07_12345678_87654321.xml
                    fileName = String.Format("{0}_{1}{2}",
                                            fileScope.ToString("D"),
                                            programID.ToString(fileScope),
                                            FileExtension)

                Case XmlDrfFileNameStyle.DrfSetName
                    ' Ex: 05_Layer_Control_Specifc_Parameters.xml
                    For Each drfType As System.Type In {GetType(TypeFile), GetType(FormatFile), GetType(ProfileFile), GetType(LanguageFile)}
                        ' Get the first available TypeFile
                        Dim methodInfo As System.Reflection.MethodInfo = GetType(DrfManager).GetMethod("GetFileFromProgramId", Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static)
                        methodInfo = methodInfo.MakeGenericMethod(drfType)
                        Dim drfFile As DrfFile = DirectCast(methodInfo.Invoke(Nothing, New Object() {fileScope, programID, False}), DrfFile)


                        If drfFile IsNot Nothing Then
                            ' The found file's own name is kept, with its extension replaced by
                            ' ".xml".
                            fileName = Path.GetFileNameWithoutExtension(drfFile.Name) + FileExtension
                            Exit For
                        End If
                    Next

                    If String.IsNullOrEmpty(fileName) AndAlso throwError Then
                        Throw New DrfException($"Failed to identify files having the scope '{fileScope.ToString}' and the program id '{programID.ToString(fileScope)}'.")
                    End If

            End Select
        Catch ex As Exception When Not throwError
            ' With throwError False any failure, including a failed reflection call, yields an
            ' empty name. With throwError True exceptions propagate, and reflection failures
            ' arrive wrapped in TargetInvocationException.
            fileName = String.Empty
        End Try

        ' An unlisted style returns an empty name.
        Return fileName
    End Function
#End Region

End Class
End Namespace
