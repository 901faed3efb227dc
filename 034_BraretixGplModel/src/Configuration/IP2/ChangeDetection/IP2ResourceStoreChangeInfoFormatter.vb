' Turns a tree of zip archive diffs into a ChangeInfo for display. FormatZipDiffs picks the
' summary, and FormatZipDiffsDetails and FormatZipDiffDetails recurse through inner diffs so that
' only leaf diffs become ChangeDetail rows. Each leaf is routed by its diff type to a formatter
' that fills the expected and actual columns with size summaries instead of the data itself.
' FormatZipDiffElementNameAndPath splits the diff path into an element name and a parent path
' under the store prefix. Descriptions come from a shared lookup that EnumTools builds once from
' ZipDiffType, guarded by a lock.
Imports System.IO
Imports System.IO.Compression
Imports System.Linq
Imports System.Text
Imports Braretix.Shared.Tools

Namespace Configuration.IP2.ChangeDetection
    Public Class IP2ResourceStoreChangeInfoFormatter
        ''' <summary>
        ''' Maps each ZipDiffType value, as a Long, to its description text; it stays Nothing until
        ''' DiffTypeDescriptions is first read.
        ''' </summary>
        Private Shared _DiffTypeDescriptions As Dictionary(Of Long, String)
        ''' <summary>
        ''' Shared lock object that lets concurrent first reads build the dictionary only once.
        ''' </summary>
        Private Shared _DiffTypeDescriptionsLock As New Object

        Private Shared ReadOnly Property DiffTypeDescriptions() As Dictionary(Of Long, String)
            Get
                ' The check, the build and the return all run under the lock, so every read takes
                ' the lock, not only the first.
                SyncLock _DiffTypeDescriptionsLock
                    If _DiffTypeDescriptions Is Nothing Then
                        _DiffTypeDescriptions = EnumTools.GetEnumMembersUsingDescription(GetType(ZipDiffType))
                    End If

                    Return _DiffTypeDescriptions
                End SyncLock
            End Get
        End Property

        ''' <summary>
        ''' CheckForChanges passes Nothing to report a failed evaluation, so Nothing here means the
        ''' comparison could not run, while an empty collection means it ran and found a match. Only
        ''' a non-empty collection gets detail rows and the Write and Read synchronization actions.
        ''' </summary>
        Public Shared Function FormatZipDiffs(diffs As ZipDiffCollection, storePathPrefix As String) As ChangeInfo
            If diffs Is Nothing Then
                Return New ChangeInfo("Failed to evaluate differences")
            ElseIf diffs.Count = 0 Then
                Return New ChangeInfo("No differences found")
            Else
                Dim details As ChangeDetailCollection = FormatZipDiffsDetails(diffs, storePathPrefix)
                Return New ChangeInfo("Configuration mismatch",
                                      details,
                                      New ChangeSynchronizationAction() {ChangeSynchronizationAction.Write,
                                                                         ChangeSynchronizationAction.Read})
            End If
        End Function

        ''' <summary>
        ''' Flattens the diffs into one list in collection order, recursing through
        ''' FormatZipDiffDetails; an empty collection gives an empty list.
        ''' </summary>
        Public Shared Function FormatZipDiffsDetails(diffs As ZipDiffCollection, storePathPrefix As String) As ChangeDetailCollection
            Dim details As New ChangeDetailCollection

            For Each diff In diffs
                details.AddRange(FormatZipDiffDetails(diff, storePathPrefix))
            Next

            Return details
        End Function

        Private Shared Function FormatZipDiffDetails(diff As ZipDiff, storePathPrefix As String) As ChangeDetailCollection
            ' A diff with inner diffs acts only as a container and adds no row of its own.
            ' Example: an archive mismatch holding two entry mismatches yields two rows, not
            ' three.
            If diff.InnerDiffs.Count <> 0 Then
                Return FormatZipDiffsDetails(diff.InnerDiffs, storePathPrefix)
            Else
                Dim details As New ChangeDetailCollection

                ' Each archive-level type shares a formatter with its entry-level twin; a type
                ' outside these eight adds no row, so a leaf can contribute nothing.
                Select Case diff.DiffType
                    Case ZipDiffType.ArchiveMismatch,
                         ZipDiffType.ArchiveEntryMismatch
                        details.Add(FormatZipDiffMismatchDetail(diff, storePathPrefix))

                    Case ZipDiffType.ArchiveMissing,
                         ZipDiffType.ArchiveEntryMissing
                        details.Add(FormatZipDiffMissingDetail(diff, storePathPrefix))

                    Case ZipDiffType.ArchiveUnexpected,
                         ZipDiffType.ArchiveEntryUnexpected
                        details.Add(FormatZipDiffUnexpectedDetail(diff, storePathPrefix))

                    Case ZipDiffType.ArchiveInvalid,
                         ZipDiffType.ArchiveEntryInvalid
                        details.Add(FormatZipDiffInvalidDetail(diff, storePathPrefix))
                End Select

                Return details
            End If
        End Function

        ''' <summary>
        ''' Each side becomes a size summary worded by level (compressed data for archives, entry
        ''' for entries); a side that is Nothing stays empty.
        ''' </summary>
        Private Shared Function FormatZipDiffMismatchDetail(diff As ZipDiff, storePathPrefix As String) As ChangeDetail
            Dim name As String = String.Empty
            Dim path As String = String.Empty

            FormatZipDiffElementNameAndPath(diff, storePathPrefix, diff.DiffPath, name, path)

            Dim expectedValue As String = String.Empty
            Dim actualValue As String = String.Empty

            If diff.DiffType = ZipDiffType.ArchiveMismatch Then
                expectedValue = If(diff.Expected Is Nothing, String.Empty, $"Binary compressed data (Size={diff.Expected.Length})")
                actualValue = If(diff.Actual Is Nothing, String.Empty, $"Binary compressed data (Size={diff.Actual.Length})")
            ElseIf diff.DiffType = ZipDiffType.ArchiveEntryMismatch Then
                expectedValue = If(diff.Expected Is Nothing, String.Empty, $"Binary entry (Size={diff.Expected.Length})")
                actualValue = If(diff.Actual Is Nothing, String.Empty, $"Binary entry (Size={diff.Actual.Length})")
            End If

            Return New ChangeDetail(name, path, FormatZipDiffDescription(diff), expectedValue, actualValue)
        End Function

        ''' <summary>
        ''' Only the expected side exists for a missing element, so expectedValue alone is filled
        ''' and actualValue always stays empty.
        ''' </summary>
        Private Shared Function FormatZipDiffMissingDetail(diff As ZipDiff, storePathPrefix As String) As ChangeDetail
            Dim name As String = String.Empty
            Dim path As String = String.Empty

            FormatZipDiffElementNameAndPath(diff, storePathPrefix, diff.DiffPath, name, path)

            Dim expectedValue As String = String.Empty
            Dim actualValue As String = String.Empty

            If diff.DiffType = ZipDiffType.ArchiveMissing Then
                expectedValue = If(diff.Expected Is Nothing, String.Empty, $"Binary compressed data (Size={diff.Expected.Length})")
            ElseIf diff.DiffType = ZipDiffType.ArchiveEntryMissing Then
                expectedValue = If(diff.Expected Is Nothing, String.Empty, $"Binary entry (Size={diff.Expected.Length})")
            End If

            Return New ChangeDetail(name, path, FormatZipDiffDescription(diff), expectedValue, actualValue)
        End Function

        ''' <summary>
        ''' Mirror of the missing case: only actualValue is filled, and expectedValue always stays
        ''' empty.
        ''' </summary>
        Private Shared Function FormatZipDiffUnexpectedDetail(diff As ZipDiff, storePathPrefix As String) As ChangeDetail
            Dim name As String = String.Empty
            Dim path As String = String.Empty

            FormatZipDiffElementNameAndPath(diff, storePathPrefix, diff.DiffPath, name, path)

            Dim expectedValue As String = String.Empty
            Dim actualValue As String = String.Empty

            If diff.DiffType = ZipDiffType.ArchiveUnexpected Then
                actualValue = If(diff.Actual Is Nothing, String.Empty, $"Binary compressed data (Size={diff.Actual.Length})")
            ElseIf diff.DiffType = ZipDiffType.ArchiveEntryUnexpected Then
                actualValue = If(diff.Actual Is Nothing, String.Empty, $"Binary entry (Size={diff.Actual.Length})")
            End If

            Return New ChangeDetail(name, path, FormatZipDiffDescription(diff), expectedValue, actualValue)
        End Function

        ''' <summary>
        ''' Works like the mismatch case and fills both sides, but each summary is prefixed with
        ''' Invalid.
        ''' </summary>
        Private Shared Function FormatZipDiffInvalidDetail(diff As ZipDiff, storePathPrefix As String) As ChangeDetail
            Dim name As String = String.Empty
            Dim path As String = String.Empty

            FormatZipDiffElementNameAndPath(diff, storePathPrefix, diff.DiffPath, name, path)

            Dim expectedValue As String = String.Empty
            Dim actualValue As String = String.Empty

            If diff.DiffType = ZipDiffType.ArchiveInvalid Then
                expectedValue = If(diff.Expected Is Nothing, String.Empty, $"Invalid binary compressed data (Size={diff.Expected.Length})")
                actualValue = If(diff.Actual Is Nothing, String.Empty, $"Invalid binary compressed data (Size={diff.Actual.Length})")
            ElseIf diff.DiffType = ZipDiffType.ArchiveEntryInvalid Then
                expectedValue = If(diff.Expected Is Nothing, String.Empty, $"Invalid binary entry (Size={diff.Expected.Length})")
                actualValue = If(diff.Actual Is Nothing, String.Empty, $"Invalid binary entry (Size={diff.Actual.Length})")
            End If

            Return New ChangeDetail(name, path, FormatZipDiffDescription(diff), expectedValue, actualValue)
        End Function

        ''' <summary>
        ''' Splits zipPath into its last segment, which is the element name, and its parent
        ''' segments, which are joined under the store prefix. Example: prefix "\Store\" and zip
        ''' path "/Config/Sub/File.json" become name "file.json" and path "store/config/sub".
        ''' </summary>
        Private Shared Sub FormatZipDiffElementNameAndPath(diff As ZipDiff,
                                                           storePathPrefix As String,
                                                           zipPath As String,
                                                           ByRef elementName As String,
                                                           ByRef elementPath As String)
            ' Both parts are lower-cased and use forward slashes; the prefix loses slashes at both
            ' ends so joining never doubles them.
            Dim formattedStorePathPrefix = If(String.IsNullOrEmpty(storePathPrefix), String.Empty, storePathPrefix.ToLower.Replace("\", "/").Trim("/"c))
            ' Only leading slashes are trimmed here, so a trailing slash is kept: "dir/" splits
            ' into "dir" and an empty element name.
            Dim formattedZipPath = If(String.IsNullOrEmpty(zipPath), String.Empty, zipPath.ToLower.Replace("\", "/").TrimStart("/"c))

            ' With no zip path the diff concerns the store itself, so there is no name and the
            ' prefix serves as the path.
            If String.IsNullOrEmpty(formattedZipPath) Then
                elementName = String.Empty
                elementPath = formattedStorePathPrefix

            Else
                Dim pathElements As List(Of String) = formattedZipPath.Split("/"c).ToList

                ' Split always returns at least one segment, so these two branches cover every
                ' non-empty path; a single segment lies directly under the prefix.
                If pathElements.Count = 1 Then
                    elementName = pathElements(0)
                    elementPath = formattedStorePathPrefix

                ElseIf pathElements.Count > 1 Then
                    elementName = pathElements(pathElements.Count - 1)
                    pathElements.RemoveAt(pathElements.Count - 1)

                    ' A separator is added only once the builder holds text, so an empty prefix
                    ' gives "config/sub" rather than "/config/sub".
                    Dim pathBuilder As StringBuilder = New StringBuilder(formattedStorePathPrefix)

                    For Each element In pathElements
                        If pathBuilder.Length <> 0 Then
                            pathBuilder.Append("/")
                        End If
                        pathBuilder.Append(element)
                    Next

                    elementPath = pathBuilder.ToString
                End If
            End If
        End Sub

        ''' <summary>
        ''' Looks up the cached text for the diff's type, with the enum value widened to the Long
        ''' key; a type with no entry yields an empty description instead of an error.
        ''' </summary>
        Private Shared Function FormatZipDiffDescription(diff As ZipDiff) As String
            Dim description As String = String.Empty

            If DiffTypeDescriptions.TryGetValue(diff.DiffType, description) Then
                Return description
            Else
                Return String.Empty
            End If
        End Function
    End Class
End Namespace
