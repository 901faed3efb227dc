' Keeps one lazily created manager that holds the DRF catalogs chosen by the CatalogSource flags,
' and routes every shared lookup through it. Instance builds and opens the manager on first use.
' Catalog and Catalogs read the catalog list under m_Lock. File queries ask each catalog for a
' DrfFile matching a scope and program id. Type-tree and enumeration queries then delegate to the
' resolved TypeFile, and resource strings check an in-memory override table before reading the
' LanguageFile. Close and Dispose clear the shared instance, so the next shared call builds a
' fresh manager with the current CatalogSource.
Imports System.Collections.Generic
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Tools

Namespace Lon.Drf
''' <summary>
''' The manager of all Braretix DRF.
'''
''' It provides methods to access information in the DRF files. It automatically handles
''' the translation of file types, resource numbers, program ids and scopes.
''' </summary>
Public NotInheritable Class DrfManager
    Implements IDisposable
    ''' <summary>
    ''' The shared manager; Close and Dispose set it to Nothing, which makes the next Instance
    ''' access construct and open a new one.
    ''' </summary>
    Private Shared _Instance As DrfManager

    ''' <summary>
    ''' Guards only the lazy creation in Instance; access to the catalog list is guarded separately
    ''' by the per-instance m_Lock.
    ''' </summary>
    Private Shared ReadOnly m_InstanceLock As New Object

#Region "Options"

    ''' <summary>
    ''' Shared rather than per instance, so these options survive Close and Dispose and are read
    ''' directly by tree nodes such as UnknownTreeNode.
    ''' </summary>
    Private Shared m_Options As New DrfOptions

    Public Shared ReadOnly Property Options As DrfOptions
        Get
            Return m_Options
        End Get
    End Property

#End Region

#Region "Constructor and catalog access"

    ''' <summary>
    ''' m_Catalogs must exist before Open runs, because Open appends the catalogs that initialize
    ''' successfully to it.
    ''' </summary>
    Private Sub New()
        GC.SuppressFinalize(Me)

        ' Create the list of catalogs.
        m_Catalogs = New List(Of DrfCatalog)

        Open()

    End Sub

    ''' <summary>
    ''' The lock makes concurrent first callers share one manager; any member reached through
    ''' Instance can therefore construct and open catalogs as a side effect.
    ''' </summary>
    Private Shared ReadOnly Property Instance As DrfManager
        Get
            SyncLock m_InstanceLock
                If _Instance Is Nothing Then _Instance = New DrfManager
                Return _Instance
            End SyncLock
        End Get
    End Property

    Public Shared Property LdrfCatalogFilePath As String

    Public Shared Property XmlDrfDirectory As String

    ''' <summary>
    ''' Defaults to the LDRF catalog only; Open may clear bits here when a catalog fails to
    ''' initialize.
    ''' </summary>
    Private Shared _CatalogSource As DrfCatalogSourceType = DrfCatalogSourceType.Ldrf

    ''' <summary>
    ''' The source of the DRF catalog. If the value is modified,
    ''' the manager is closed (which clears all catalogs), the property is set
    ''' and the manager is enabled again by loading the appropriate
    ''' LDRF or XML catalogs.
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Property CatalogSource As DrfCatalogSourceType
        Get
            Return _CatalogSource
        End Get
        Set(value As DrfCatalogSourceType)
            ' Setting the current value again returns early, so the loaded catalogs are kept.
            If _CatalogSource = value Then
                Return
            End If
            ' Reading Instance here first creates and opens a manager if none exists; Close then
            ' clears the shared instance, so the next access rebuilds it with the new value.
            Instance.Close()
            _CatalogSource = value
        End Set
    End Property

    ''' <summary>
    ''' Indicates whether the catalog sanity check (compare headers) is performed.
    ''' </summary>
    Public Shared Property CatalogSanityCheckEnabled As Boolean = True

    ''' <summary>
    ''' Returns the last catalog in list order whose Type contains every flag of type, or Nothing
    ''' when none matches; a combined flag only matches a catalog that carries all of its bits.
    ''' </summary>
    Private Shared ReadOnly Property Catalog(type As DrfCatalogSourceType) As DrfCatalog
        Get
            SyncLock Instance.m_Lock

                Dim result As DrfCatalog = Nothing

                For Each cat In Instance.m_Catalogs
                    If EnumTools.ContainsAllFlagsOf(cat.Type, type) Then
                        result = cat
                    End If
                Next

                Return result
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' Returns a copy, so callers can iterate without holding m_Lock while Open or Close changes
    ''' the list. Calling Catalog inside the SyncLock works because the lock is re-entrant on the
    ''' same thread.
    ''' </summary>
    Private Shared ReadOnly Property Catalogs(Optional includeSandbox As Boolean = True) As List(Of DrfCatalog)
        Get
            SyncLock Instance.m_Lock
                Dim cats As New List(Of DrfCatalog)(Instance.m_Catalogs)

                If Not includeSandbox AndAlso EnumTools.ContainsAllFlagsOf(CatalogSource, DrfCatalogSourceType.Mixed) Then
                    ' When no XML catalog is loaded, Catalog returns Nothing and List.Remove
                    ' simply finds nothing to remove.
                    cats.Remove(Catalog(DrfCatalogSourceType.Xml))
                End If

                Return cats
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' Acts on the shared _Instance rather than on Me; m_IsDisposed is set even when disposing is
    ''' False.
    ''' </summary>
    Private Sub Dispose(disposing As Boolean)
        If Not m_IsDisposed Then
            If disposing Then
                _Instance.Close()
                _Instance = Nothing
            End If
        End If
        m_IsDisposed = True
    End Sub

    Private Sub IDisposable_Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Goes through Instance, so calling this with no manager alive first builds and opens one,
    ''' then closes it.
    ''' </summary>
    Public Shared Sub Dispose()
        DrfManager.Instance.Dispose(True)
    End Sub

#End Region

#Region "Opening and closing"

    ''' <summary>
    ''' Only catalogs whose Initialize succeeded; read and written under m_Lock.
    ''' </summary>
    Private m_Catalogs As List(Of DrfCatalog)
    Private m_IsDisposed As Boolean

    ''' <summary>
    ''' Builds candidate catalogs from the CatalogSource flags, initializes each one, drops any that
    ''' throw, and publishes the survivors.
    ''' </summary>
    Private Sub Open()
        SyncLock m_Lock

            ' From the constructor this branch always runs, because m_Catalogs was just created.
            ' _Instance is still Nothing during construction, so Close returns at once and the
            ' assignment publishes the new manager.
            If m_Catalogs IsNot Nothing Then
                Close()
                _Instance = Me
            End If

            Dim list As List(Of DrfCatalog) = New List(Of DrfCatalog)

            ' The XML catalog is added before the LDRF one, so both the candidate list and
            ' m_Catalogs keep the order Xml, Ldrf.
            If EnumTools.ContainsAllFlagsOf(CatalogSource, DrfCatalogSourceType.Xml) Then
                list.Add(New XmlCatalog)
            End If

            If EnumTools.ContainsAllFlagsOf(CatalogSource, DrfCatalogSourceType.Ldrf) Then
                list.Add(New LdrfCatalog)
            End If

            ' Walking backwards lets a failed entry be removed at index i without shifting the
            ' entries still to be visited.
            For i = list.Count - 1 To 0 Step -1
                Try
                    list(i).Initialize()
                Catch ex As Exception
                    Dim c = list(i)
                    list.Remove(c)
                    ' Xor clears the failed catalog's Type bits from the source. For example, a
                    ' source of Xml or Ldrf with a failing XML catalog leaves Ldrf, so later flag
                    ' checks treat XML as disabled.
                    _CatalogSource = _CatalogSource Xor c.Type
                    ErrorManager.LogError(ex, String.Format("{0} catalog has been disabled. ", c.Type))

                End Try

            Next
            For Each c As DrfCatalog In list
                m_Catalogs.Add(c)

            Next

        End SyncLock
    End Sub

    ''' <summary>
    ''' Returns early when no manager is published. Otherwise it disposes the catalogs that
    ''' implement IDisposable and clears the list; errors are only logged, and the Finally block
    ''' always clears _Instance so the manager is rebuilt on next use.
    ''' </summary>
    Private Sub Close()
        If _Instance Is Nothing Then
            Return
        End If

        SyncLock m_Lock

            Try
                For Each cat In m_Catalogs
                    If TypeOf cat Is IDisposable Then
                        DirectCast(cat, IDisposable).Dispose()
                    End If
                Next

                m_Catalogs.Clear()

            Catch ex As Exception
                ErrorManager.LogErrorBackgroundOnly(ex)

            Finally
                _Instance = Nothing

            End Try

        End SyncLock
    End Sub

#End Region

#Region "Adding folders to the catalogs"

    ''' <summary>
    ''' Removes duplicate paths with case-sensitive string equality while keeping first-seen order.
    ''' The call does nothing when no loaded catalog matches sourceType.
    ''' </summary>
    Public Shared Sub AddFoldersToCatalog(sourceType As DrfCatalogSourceType, ParamArray paths() As String)
        Dim listPaths As New List(Of String)

        For Each path In paths
            If Not listPaths.Contains(path) Then
                listPaths.Add(path)
            End If
        Next

        Dim catalog As DrfCatalog = DrfManager.Catalog(sourceType)
        If catalog IsNot Nothing Then
            catalog.AddFolders(listPaths.ToArray())
        End If
    End Sub

#End Region

#Region "File information"

    ''' <summary>
    ''' Returns the type of all DRF file from the catalog.
    ''' </summary>
    ''' <typeparam name="T">The type of DRF file to retrieve.</typeparam>
    ''' <returns>The entire available collection of the specified type.</returns>
    ''' <remarks></remarks>
    Public Shared Function GetAllFiles(Of T As DrfFile)(Optional includeSandbox As Boolean = True) As List(Of T)
        Dim listFiles As New List(Of T)

        ' Concatenates the results in catalog order; files of the same type from different
        ' catalogs are all kept.
        For Each cat In Catalogs(includeSandbox)
            listFiles.AddRange(cat.GetAllFiles(Of T)())
        Next

        Return listFiles
    End Function

    ''' <summary>
    ''' Returns the type of all DRF file from the catalog.
    ''' </summary>
    ''' <typeparam name="T">The type of DRF file to retrieve.</typeparam>
    ''' <returns>The entire available collection of the specified type.</returns>
    ''' <remarks></remarks>
    Public Shared Function GetAllFiles(Of T As DrfFile)(programId As ProgramIdInfo, Optional includeSandbox As Boolean = True) As List(Of T)
        ' An empty program id only searches the Standard scope; any other id walks from Product
        ' down to Standard, asking every catalog at each step, so results are ordered from the
        ' most specific scope to the least.
        Dim startScope As FileScope = If(programId.Equals(ProgramIdInfo.Empty), FileScope.Standard, FileScope.Product)
        Dim stopScope As FileScope = FileScope.Standard
        Dim listFiles As New List(Of T)

        While startScope >= stopScope
            For Each cat In Catalogs(includeSandbox)
                Dim file As T = cat.GetFileFromProgramId(Of T)(startScope, programId, False)
                If file IsNot Nothing Then
                    listFiles.Add(file)
                End If
            Next
            startScope -= 1
        End While

        Return listFiles
    End Function

    ''' <summary>
    ''' Asks every catalog, including the XML sandbox, and keeps the first non-null file. With
    ''' FileScope.First, a later catalog's file replaces it only when its Scope value is greater, so
    ''' ties keep the earlier catalog.
    ''' </summary>
    Public Shared Function GetFileFromProgramId(Of T As DrfFile)(scope As FileScope, programId As ProgramIdInfo, Optional throwError As Boolean = True) As T
        Dim result As T = Nothing

        For Each cat In Catalogs(True)
            Dim newFile As T = cat.GetFileFromProgramId(Of T)(scope, programId, False)
            If result Is Nothing Then
                result = newFile
            ElseIf scope = FileScope.First Then
                If newFile IsNot Nothing AndAlso result.Scope < newFile.Scope Then
                    result = newFile
                End If
            End If
        Next

        ' Failure is reported only after all catalogs were asked; with throwError False the caller
        ' receives Nothing.
        If result Is Nothing AndAlso throwError Then
            Throw New DrfException("Unable to find the file of type '" & GetType(T).Name & "' having the scope '" & scope.ToString & "' and the program id '" & programId.ToString(scope) & "'.")
        End If
        Return result
    End Function
    ''' <summary>
    ''' Same lookup restricted to the one catalog selected by sourceType; it returns Nothing or
    ''' throws when that catalog is not loaded.
    ''' </summary>
    Public Shared Function GetCatalogFileFromProgramId(Of T As DrfFile)(sourceType As DrfCatalogSourceType, scope As FileScope, programId As ProgramIdInfo, Optional throwError As Boolean = True) As T
        Dim result As T = Nothing

        Dim Catalog = DrfManager.Catalog(sourceType)
        If Catalog IsNot Nothing Then
            Dim newFile As T = Catalog.GetFileFromProgramId(Of T)(scope, programId, False)
            If result Is Nothing Then
                result = newFile
            ElseIf scope = FileScope.First Then
                If newFile IsNot Nothing AndAlso result.Scope < newFile.Scope Then
                    result = newFile
                End If
            End If
        End If

        If result Is Nothing AndAlso throwError Then
            Throw New DrfException("Unable to find the file of type '" & GetType(T).Name & "' having the scope '" & scope.ToString & "' and the program id '" & programId.ToString(scope) & "'.")
        End If
        Return result
    End Function

#End Region

#Region "Type File"

    ''' <summary>
    ''' With FileScope.First, scopes are searched from Product downward and the first TypeFile whose
    ''' tree for index exists wins. In that case, scope is rewritten to the file's actual Scope;
    ''' when nothing is found it stays First and Nothing is returned.
    ''' </summary>
    Public Shared Function GetTypeTreeRootNode(ByRef scope As FileScope, programId As ProgramIdInfo, index As Integer, source As TypeTreeSource) As TreeNodeBase
        Dim tree As TreeNodeBase = Nothing
        Dim s As FileScope
        If scope = FileScope.First Then
            ' Iterate the scopes from the end to the beginning,
            ' looking for the first DRF file of a given type containing the requested structure.
            Dim startScope = FileScope.Product
            Dim stopScope = CType(CInt(s = FileScope.First), FileScope)

            For s = startScope To stopScope Step -1
                ' Integer values between members that have no FileScope name are skipped, so only
                ' real scopes are queried.
                If Not [Enum].IsDefined(GetType(FileScope), s) Then Continue For

                Dim drf = GetFileFromProgramId(Of TypeFile)(s, programId, False)
                If drf Is Nothing Then Continue For

                tree = drf.GetTypeTreeRootNode(source, index)
                If tree IsNot Nothing Then
                    scope = drf.Scope
                    Exit For
                End If
            Next

        Else
            ' An explicit scope uses the throwing lookup, so a missing TypeFile raises
            ' DrfException instead of returning Nothing.
            Dim drf = GetFileFromProgramId(Of TypeFile)(scope, programId)
            tree = drf.GetTypeTreeRootNode(source, index)
        End If

        Return tree
    End Function
    ''' <summary>
    ''' Name-based twin of the index overload; the same scope search and ByRef update apply.
    ''' </summary>
    Public Shared Function GetTypeTreeRootNode(ByRef scope As FileScope, programId As ProgramIdInfo, name As String, source As TypeTreeSource) As TreeNodeBase
        Dim tree As TreeNodeBase = Nothing
        Dim s As FileScope
        If scope = FileScope.First Then
            ' Iterate the scopes from the end to the beginning,
            ' looking for the first DRF file of a given type containing the requested structure.
            Dim startScope = FileScope.Product
            Dim stopScope = CType(CInt(s = FileScope.First), FileScope)

            For s = startScope To stopScope Step -1
                If Not [Enum].IsDefined(GetType(FileScope), s) Then Continue For

                Dim drf = GetFileFromProgramId(Of TypeFile)(s, programId, False)
                If drf Is Nothing Then Continue For

                tree = drf.GetTypeTreeRootNode(source, name)
                If tree IsNot Nothing Then
                    scope = drf.Scope
                    Exit For
                End If
            Next

        Else
            Dim drf = GetFileFromProgramId(Of TypeFile)(scope, programId)
            tree = drf.GetTypeTreeRootNode(source, name)
        End If

        Return tree
    End Function

    ''' <summary>
    ''' Basic types are built without any file lookup. Other types are resolved by name, and a
    ''' format whose scope was First is pinned to the scope actually found, so later lookups skip
    ''' the search.
    ''' </summary>
    Public Shared Function GetTypeTreeRootNode(format As TypeFormatInfo) As TreeNodeBase
        If format Is Nothing Then Return Nothing

        Dim tree As TreeNodeBase
        If format.IsBasicType Then
            tree = TreeNodeBase.FromBasicType(format)
        Else
            Dim scope = format.Scope
            tree = GetTypeTreeRootNode(scope, format.ProgramId, format.TypeName, format.TypeSource)
            If format.Scope = FileScope.First Then format.ChangeScope(scope)
        End If

        Return tree

    End Function

    Public Shared Function GetTypeTreeRootNode(fromEntity As DataEntity) As TreeNodeBase
        If fromEntity Is Nothing Then Return Nothing
        Return GetTypeTreeRootNode(fromEntity.Format)
    End Function

    ''' <summary>
    ''' Each enumeration helper resolves the TypeFile with the throwing lookup, so a missing file
    ''' raises DrfException before the TypeFile is consulted.
    ''' </summary>
    Public Shared Function GetEnumerationMembersByIndex(scope As FileScope, programId As ProgramIdInfo, enumIndex As Integer, minimum As Integer, maximum As Integer, ByRef enumName As String) As Dictionary(Of Integer, EnumMemberInfo)
        Dim scopedTypeFile = GetFileFromProgramId(Of TypeFile)(scope, programId)
        Return scopedTypeFile.GetEnumerationMembersByIndex(enumIndex, minimum, maximum, enumName)
    End Function

    Public Shared Function GetEnumerationMembersByName(scope As FileScope, programId As ProgramIdInfo, enumName As String, minimum As Integer, maximum As Integer, ByRef enumIndex As Integer) As Dictionary(Of Integer, EnumMemberInfo)
        Dim scopedTypeFile = GetFileFromProgramId(Of TypeFile)(scope, programId)
        Return scopedTypeFile.GetEnumerationMembersByName(enumName, minimum, maximum, enumIndex)
    End Function

    Public Shared Function GetEnumerationName(scope As FileScope, programId As ProgramIdInfo, enumIndex As Integer) As String
        Dim scopedTypefile = GetFileFromProgramId(Of TypeFile)(scope, programId)
        Return scopedTypefile.GetEnumerationName(enumIndex)
    End Function

    Public Shared Function GetEnumerationIndex(scope As FileScope, programId As ProgramIdInfo, enumName As String) As Integer
        Dim scopedTypefile = GetFileFromProgramId(Of TypeFile)(scope, programId)
        Return scopedTypefile.GetEnumerationIndex(enumName)
    End Function

    Public Shared Function GetEnumerationInfo(scope As FileScope, programId As ProgramIdInfo, enumName As String) As EnumerationInfo
        Dim scopedTypefile = GetFileFromProgramId(Of TypeFile)(scope, programId)
        Return scopedTypefile.GetEnumerationInfo(enumName)
    End Function

    Public Shared Function GetEnumerationInfo(scope As FileScope, programId As ProgramIdInfo, enumIndex As Integer) As EnumerationInfo
        Dim scopedTypefile = GetFileFromProgramId(Of TypeFile)(scope, programId)
        Return scopedTypefile.GetEnumerationInfo(enumIndex)
    End Function

#End Region

#Region "Format File"

    ''' <summary>
    ''' Keyed by the scoped program id string, a colon and the resource index; for index 12 the key
    ''' ends in ":12". Held per instance, so overrides are lost when the manager is closed and
    ''' rebuilt.
    ''' </summary>
    Private m_UnitOverrides As New Dictionary(Of String, String)

    ''' <summary>
    ''' An override for the same key shadows the language file, and in that case no file lookup
    ''' happens at all.
    ''' </summary>
    Public Shared Function GetResourceString(scope As FileScope, programId As ProgramIdInfo, resourceIndex As Integer) As String
        Dim key = programId.ToString(scope) & ":" & CStr(resourceIndex)
        If Instance.m_UnitOverrides.ContainsKey(key) Then
            Return Instance.m_UnitOverrides(key)
        End If

        Dim drf = GetFileFromProgramId(Of LanguageFile)(scope, programId)
        Return drf.GetString(resourceIndex)
    End Function

    ''' <summary>
    ''' Adds a new override or replaces the existing value for the same scope, program id and index.
    ''' </summary>
    Public Shared Sub AddMeasurementUnitOverride(scope As FileScope, programId As ProgramIdInfo, index As Integer, overrideValue As String)
        Dim key = programId.ToString(scope) & ":" & CStr(index)
        If Instance.m_UnitOverrides.ContainsKey(key) Then
            Instance.m_UnitOverrides(key) = overrideValue

        Else
            Instance.m_UnitOverrides.Add(key, overrideValue)

        End If
    End Sub

    ''' <summary>
    ''' Removing a key that has no override does nothing.
    ''' </summary>
    Public Shared Sub RemoveMeasurementUnitOverride(scope As FileScope, programId As ProgramIdInfo, index As Integer)
        Dim key = programId.ToString(scope) & ":" & CStr(index)
        If Instance.m_UnitOverrides.ContainsKey(key) Then
            Instance.m_UnitOverrides.Remove(key)
        End If
    End Sub

#End Region

#Region "Lock"

    ''' <summary>
    ''' Guards m_Catalogs in Open, Close, Catalog and Catalogs; it is per instance, so a rebuilt
    ''' manager has a new lock.
    ''' </summary>
    Private m_Lock As New Object

#End Region

End Class
End Namespace
