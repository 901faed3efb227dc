Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Drf

''' <summary>
''' Holds the generate command's inclusion and exclusion filters and tells which DRF sets (scope
''' and program id) are not to be built. With no inclusion filter every set is included; each kind
''' of inclusion filter given must match (any of its values). A set matching any exclusion filter
''' is excluded. Names compare with the file name without extension, without regard to case.
''' </summary>
Public Class DrfFileFilterManager

    Public ReadOnly Property NameInclusions As New List(Of String)
    Public ReadOnly Property ScopeInclusions As New List(Of FileScope)
    Public ReadOnly Property ProgramIdInclusions As New List(Of ProgramIdInfo)
    Public ReadOnly Property SetInclusions As New List(Of Tuple(Of FileScope, ProgramIdInfo))

    Public ReadOnly Property NameExclusions As New List(Of String)
    Public ReadOnly Property ScopeExclusions As New List(Of FileScope)
    Public ReadOnly Property ProgramIdExclusions As New List(Of ProgramIdInfo)
    Public ReadOnly Property SetExclusions As New List(Of Tuple(Of FileScope, ProgramIdInfo))

    ''' <summary>
    ''' Returns the sets of the files that the filters leave out, each set once.
    ''' </summary>
    Public Function BuildDrfSetExclusions(files As IEnumerable(Of DrfFile)) As List(Of Tuple(Of FileScope, ProgramIdInfo))
        Dim result As New List(Of Tuple(Of FileScope, ProgramIdInfo))
        For Each file In files
            If IsIncluded(file) AndAlso Not IsExcluded(file) Then Continue For
            If Not result.Any(Function(s) IsSet(s, file)) Then
                result.Add(New Tuple(Of FileScope, ProgramIdInfo)(file.Scope, file.ProgramId))
            End If
        Next
        Return result
    End Function

    Private Function IsIncluded(file As DrfFile) As Boolean
        Return (NameInclusions.Count = 0 OrElse NameInclusions.Any(Function(n) IsName(n, file))) AndAlso
               (ScopeInclusions.Count = 0 OrElse ScopeInclusions.Contains(file.Scope)) AndAlso
               (ProgramIdInclusions.Count = 0 OrElse ProgramIdInclusions.Any(Function(p) p.Equals(file.ProgramId))) AndAlso
               (SetInclusions.Count = 0 OrElse SetInclusions.Any(Function(s) IsSet(s, file)))
    End Function

    Private Function IsExcluded(file As DrfFile) As Boolean
        Return NameExclusions.Any(Function(n) IsName(n, file)) OrElse
               ScopeExclusions.Contains(file.Scope) OrElse
               ProgramIdExclusions.Any(Function(p) p.Equals(file.ProgramId)) OrElse
               SetExclusions.Any(Function(s) IsSet(s, file))
    End Function

    Private Shared Function IsName(name As String, file As DrfFile) As Boolean
        Return String.Equals(IO.Path.GetFileNameWithoutExtension(file.Name), name, StringComparison.OrdinalIgnoreCase)
    End Function

    Private Shared Function IsSet(drfSet As Tuple(Of FileScope, ProgramIdInfo), file As DrfFile) As Boolean
        Return drfSet.Item1 = file.Scope AndAlso Object.Equals(drfSet.Item2, file.ProgramId)
    End Function

End Class
