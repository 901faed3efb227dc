' Declares a file entry that pairs a path with raw bytes, and a contract for objects that hand out
' lists of such entries and take lists back.
Namespace Documents.LayoutTree

    '==========================================================================
    Public Interface IDefaultLayoutFileEntry

        ReadOnly Property FilePath As String

        ReadOnly Property Data As Byte()

    End Interface

    '==========================================================================
    Public Interface IDefaultLayoutFileEntrySupport

        Function ProvideDefaultLayoutFileEntries() As List(Of IDefaultLayoutFileEntry)

        ''' <summary>
        ''' Accepts the same list type that ProvideDefaultLayoutFileEntries returns.
        ''' </summary>
        Sub RestoreDefaultLayoutFileEntries(fileEntries As List(Of IDefaultLayoutFileEntry))

    End Interface

End Namespace
