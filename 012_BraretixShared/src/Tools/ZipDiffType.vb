Namespace Tools
    ''' <summary>
    ''' The kinds of difference <see cref="ZipDiffAnalyzer"/> reports, for a whole archive or one of its entries.
    ''' </summary>
    Public Enum ZipDiffType
        ArchiveMismatch
        ArchiveMissing
        ArchiveUnexpected
        ArchiveInvalid
        ArchiveEntryMismatch
        ArchiveEntryMissing
        ArchiveEntryUnexpected
        ArchiveEntryInvalid
    End Enum
End Namespace
