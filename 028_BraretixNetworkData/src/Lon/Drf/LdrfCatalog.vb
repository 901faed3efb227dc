Imports System.IO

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

        Friend Overrides Sub Initialize()
            If String.IsNullOrEmpty(DrfManager.LdrfCatalogFilePath) OrElse Not Directory.Exists(DrfManager.LdrfCatalogFilePath) Then
                Throw New DrfException($"The LDRF catalog path {DrfManager.LdrfCatalogFilePath} does not exist.")
            End If
            OpenCatalog()
        End Sub

        ''' <summary>
        ''' Reopens the catalog: the format files (*.fmt, plain text) of the catalog folder and of
        ''' the added folders. Their scope and program id are those of the standard resource set.
        ''' </summary>
        Private Sub OpenCatalog()
            m_Files.Clear()
            Dim folders As New List(Of String)
            folders.Add(DrfManager.LdrfCatalogFilePath)
            folders.AddRange(m_FoldersToAdd)
            For Each folder As String In folders
                If Not Directory.Exists(folder) Then Continue For
                For Each path As String In Directory.GetFiles(folder, "*.fmt", SearchOption.AllDirectories)
                    m_Files.Add(New LdrfFormatFile(path, FileScope.Standard, ProgramIdInfo.Empty, Me))
                Next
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
