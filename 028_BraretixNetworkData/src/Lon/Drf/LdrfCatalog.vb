Imports System.IO
Imports LCADRF32Lib

Namespace Lon.Drf

    ''' <summary>
    ''' Catalog of the LonMark resource files (LDRF) found under <see cref="DrfManager.LdrfCatalogFilePath"/>
    ''' and the folders added to it. Files are resolved by scope and program id as in the XML catalog.
    ''' </summary>
    Friend Class LdrfCatalog
        Inherits DrfCatalog

        Private m_FoldersToAdd As New List(Of String)
        Private m_Files As New List(Of DrfFile)

        Public Overrides ReadOnly Property Type() As DrfCatalogSourceType
            Get
                Return DrfCatalogSourceType.Ldrf
            End Get
        End Property

        ''' <summary>The catalog path set on the manager, else the LonWorks types folder.</summary>
        Private ReadOnly Property CatalogPath As String
            Get
                Return If(String.IsNullOrEmpty(DrfManager.LdrfCatalogFilePath), LonWorksUtils.GetCommonDrfPath(), DrfManager.LdrfCatalogFilePath)
            End Get
        End Property

        Friend Overrides Sub Initialize()
            If Not Directory.Exists(CatalogPath) Then
                Throw New DrfException($"The LDRF catalog path {CatalogPath} does not exist.")
            End If
            OpenCatalog()
        End Sub

        ''' <summary>
        ''' Reopens the catalog: the type (*.typ) and functional profile (*.fpt) files of the catalog folder
        ''' and of the added folders, opened through the LonMark resource library, which gives each its scope
        ''' and program id; then the format files (*.fmt, plain text), which take those of the type file of
        ''' the same name beside them, else those of the standard resource set.
        ''' </summary>
        Private Sub OpenCatalog()
            For Each file As ILdrfFile In m_Files.OfType(Of ILdrfFile)
                If file.Handle <> 0 Then LdrfTypesClass.CloseFile(file.Handle)
            Next
            m_Files.Clear()
            Dim folders As New List(Of String)
            folders.Add(CatalogPath)
            folders.AddRange(m_FoldersToAdd)
            Dim paths As New List(Of String)
            For Each folder As String In folders
                If Directory.Exists(folder) Then paths.AddRange(Directory.GetFiles(folder, "*.*", SearchOption.AllDirectories))
            Next
            ' A folder given beside one of its parents is read once.
            paths = paths.Select(Function(p) IO.Path.GetFullPath(p)).Distinct().ToList()
            For Each path As String In paths
                Dim extension As String = IO.Path.GetExtension(path).ToLowerInvariant()
                If extension <> ".typ" AndAlso extension <> ".fpt" Then Continue For
                Dim handle As Integer = LdrfFileManagerClass.OpenFile(path)
                Dim scope As Integer
                Dim programIdTemplate As String = String.Empty
                Call New LdrfFileManagerClass().GetFileScope(handle, scope, programIdTemplate)
                If extension = ".typ" Then
                    m_Files.Add(New LdrfTypeFile(path, CType(scope, FileScope), New ProgramIdInfo(programIdTemplate), Me, handle))
                Else
                    m_Files.Add(New LdrfProfileFile(path, CType(scope, FileScope), New ProgramIdInfo(programIdTemplate), Me, handle))
                End If
            Next
            For Each path As String In paths
                If IO.Path.GetExtension(path).ToLowerInvariant() <> ".fmt" Then Continue For
                Dim typeFile As TypeFile = m_Files.OfType(Of LdrfTypeFile).FirstOrDefault(Function(f) String.Equals(IO.Path.ChangeExtension(f.FilePath, Nothing), IO.Path.ChangeExtension(path, Nothing), StringComparison.OrdinalIgnoreCase))
                If typeFile Is Nothing Then
                    m_Files.Add(New LdrfFormatFile(path, FileScope.Standard, ProgramIdInfo.Empty, Me))
                Else
                    m_Files.Add(New LdrfFormatFile(path, typeFile.Scope, typeFile.ProgramId, Me))
                End If
            Next
        End Sub

        Friend Overrides Sub AddFolders(ParamArray paths() As String)
            For Each folder As String In paths
                If Not m_FoldersToAdd.Contains(folder) Then m_FoldersToAdd.Add(folder)
            Next
            OpenCatalog()
        End Sub

        Friend Overrides Sub RemoveFolders(ParamArray paths() As String)
            For Each folder As String In paths
                m_FoldersToAdd.Remove(folder)
            Next
            OpenCatalog()
        End Sub

        Friend Overrides Function GetAllFiles(Of T As DrfFile)() As List(Of T)
            Return m_Files.OfType(Of T).ToList()
        End Function

        Friend Overrides Function GetFileFromProgramId(Of T As DrfFile)(scope As FileScope, programId As ProgramIdInfo, Optional throwError As Boolean = True) As T
            Dim hierarchical As Boolean = (scope = FileScope.First)
            If hierarchical Then scope = FileScope.ManufacturerDeviceClassSubclassAndModel
            Do
                For Each file As T In m_Files.OfType(Of T)
                    If file.Scope = scope AndAlso file.ProgramId.EqualsForScope(programId, scope) Then Return file
                Next
                If Not hierarchical Then Exit Do
                scope = CType(scope - 1, FileScope)
                If scope = FileScope.DeviceClass Or scope = FileScope.Subclass Then scope = FileScope.Standard
            Loop While scope <> FileScope.First

            If throwError Then
                Throw New DrfException("Unable to find the file of type '" & GetType(T).Name & "' having the scope '" & scope.ToString() & "' and the program id '" & programId.ToString(scope) & "'.")
            End If
            Return Nothing
        End Function

    End Class

End Namespace
