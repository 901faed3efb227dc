' Compares two zip archives given as byte arrays and reports the differences as a tree of ZipDiff
' objects. The public Analyze builds a ZipDiffRulesResolver from the Rules list and passes it to
' the private Analyze, which unpacks both archives, matches entries by name, then compares
' contents by CRC32, consulting the resolver so that ignored entries produce no diff. Entry-level
' differences collect under a single ArchiveMismatch diff. StopOnFirstDiff makes Analyze return as
' soon as the first such difference is recorded.
Imports System.IO
Imports Braretix.Shared.Encryption

Namespace Tools
    Public Class ZipDiffAnalyzer
        ''' <summary>
        ''' Rules are read on every Analyze call, so changes made between calls take effect on the
        ''' next one.
        ''' </summary>
        Private _Rules As List(Of ZipDiffRule) = New List(Of ZipDiffRule)
        Private _StopOnFirstDiff As Boolean = False

        Public ReadOnly Property Rules() As List(Of ZipDiffRule)
            Get
                Return _Rules
            End Get
        End Property

        ''' <summary>
        ''' When True, Analyze returns right after the first entry-level diff, with that diff alone
        ''' under the ArchiveMismatch parent.
        ''' </summary>
        Public Property StopOnFirstDiff() As Boolean
            Get
                Return _StopOnFirstDiff
            End Get
            Set(ByVal value As Boolean)
                _StopOnFirstDiff = value
            End Set
        End Property

        Public Function Analyze(ByVal actual() As Byte, ByVal expected() As Byte) As ZipDiffCollection
            Dim rulesResolver = New ZipDiffRulesResolver(Rules)
            Return Analyze(actual, expected, rulesResolver)
        End Function

        Private Function Analyze(ByVal actual() As Byte, ByVal expected() As Byte, ByVal rulesResolver As ZipDiffRulesResolver) As ZipDiffCollection
            ' Two missing archives count as equal; a single missing side yields one diff holding
            ' only the bytes that exist.
            If actual Is Nothing AndAlso expected Is Nothing Then
                Return New ZipDiffCollection
            End If

            If Not actual Is Nothing AndAlso expected Is Nothing Then
                Return New ZipDiffCollection({New ZipDiff(Nothing, actual, Nothing, ZipDiffType.ArchiveUnexpected)})
            End If

            If actual Is Nothing AndAlso Not expected Is Nothing Then
                Return New ZipDiffCollection({New ZipDiff(Nothing, Nothing, expected, ZipDiffType.ArchiveMissing)})
            End If

            Dim actualEntries As List(Of IZipEntry) = Nothing
            Dim expectedEntries As List(Of IZipEntry) = Nothing

            ' Any exception while unpacking is reported as ArchiveInvalid for that side alone, and
            ' no entries are compared.
            If Not TryExtractZipEntries(actual, actualEntries) Then
                Return New ZipDiffCollection({New ZipDiff(Nothing, actual, Nothing, ZipDiffType.ArchiveInvalid)})
            End If

            If Not TryExtractZipEntries(expected, expectedEntries) Then
                Return New ZipDiffCollection({New ZipDiff(Nothing, Nothing, expected, ZipDiffType.ArchiveInvalid)})
            End If

            Dim diffs As ZipDiffCollection = New ZipDiffCollection
            ' Entry-level diffs accumulate as children of this one parent; it is added to the
            ' result only when it has children or when stopping early.
            Dim interestingDiff As ZipDiff = New ZipDiff(Nothing, actual, expected, ZipDiffType.ArchiveMismatch)

            ' Detect extra zip entries (zip entries that are present in actual zip archive but not present in expected zip archive).
            For Each actualEntry As IZipEntry In (From a In actualEntries Where (Not expectedEntries.Any(Function(e) String.Equals(e.Name, a.Name, StringComparison.InvariantCultureIgnoreCase)))).ToList()
                actualEntries.Remove(actualEntry)

                If ShouldIgnore(actualEntry, rulesResolver) Then
                    Continue For
                End If

                ' If reading the entry fails, the diff carries this empty array and is marked
                ' ArchiveEntryInvalid instead of ArchiveEntryUnexpected.
                Dim actualEntryBytes As Byte() = New Byte() {}
                If TryGetZipEntryBytes(actualEntry, actualEntryBytes) Then
                    interestingDiff.InnerDiffs.Add(New ZipDiff(actualEntry.Name, actualEntryBytes, Nothing, ZipDiffType.ArchiveEntryUnexpected))
                Else
                    interestingDiff.InnerDiffs.Add(New ZipDiff(actualEntry.Name, actualEntryBytes, Nothing, ZipDiffType.ArchiveEntryInvalid))
                End If

                If StopOnFirstDiff Then
                    diffs.Add(interestingDiff)
                    Return diffs
                End If
            Next

            ' Detect missing zip entries (zip entries that are present in expected zip archive but not present in actual zip archive).
            For Each expectedEntry As IZipEntry In (From e In expectedEntries Where (Not actualEntries.Any(Function(a) String.Equals(a.Name, e.Name, StringComparison.InvariantCultureIgnoreCase)))).ToList()
                expectedEntries.Remove(expectedEntry)

                If ShouldIgnore(expectedEntry, rulesResolver) Then
                    Continue For
                End If

                Dim expectedEntryBytes As Byte() = New Byte() {}
                If TryGetZipEntryBytes(expectedEntry, expectedEntryBytes) Then
                    interestingDiff.InnerDiffs.Add(New ZipDiff(expectedEntry.Name, Nothing, expectedEntryBytes, ZipDiffType.ArchiveEntryMissing))
                Else
                    interestingDiff.InnerDiffs.Add(New ZipDiff(expectedEntry.Name, Nothing, expectedEntryBytes, ZipDiffType.ArchiveEntryInvalid))
                End If

                If StopOnFirstDiff Then
                    diffs.Add(interestingDiff)
                    Return diffs
                End If
            Next

            For Each actualEntry As IZipEntry In actualEntries
                If ShouldIgnore(actualEntry, rulesResolver) Then
                    Continue For
                End If

                ' Because of the two loops above, a match exists here, so expectedMatchEntry is
                ' not Nothing.
                Dim expectedMatchEntry = expectedEntries.FirstOrDefault(Function(e) String.Equals(e.Name, actualEntry.Name, StringComparison.InvariantCultureIgnoreCase))

                Dim actualEntryBytes As Byte() = New Byte() {}
                Dim expectedEntryBytes As Byte() = New Byte() {}
                ' Assigning Nothing to a UInt32 gives 0; both values are overwritten before they
                ' are compared.
                Dim actualEntryCrc As UInt32 = Nothing
                Dim expectedEntryCrc As UInt32 = Nothing

                ' Each step that fails on the actual or expected side records an
                ' ArchiveEntryInvalid diff for that side and skips the entry, so no mismatch is
                ' reported for it.
                If Not TryGetZipEntryBytes(actualEntry, actualEntryBytes) Then
                    interestingDiff.InnerDiffs.Add(New ZipDiff(actualEntry.Name, actualEntryBytes, Nothing, ZipDiffType.ArchiveEntryInvalid))

                    If StopOnFirstDiff Then
                        diffs.Add(interestingDiff)
                        Return diffs
                    End If

                    Continue For
                End If

                If Not TryGetZipEntryCrc(actualEntryBytes, actualEntryCrc) Then
                    interestingDiff.InnerDiffs.Add(New ZipDiff(actualEntry.Name, actualEntryBytes, Nothing, ZipDiffType.ArchiveEntryInvalid))

                    If StopOnFirstDiff Then
                        diffs.Add(interestingDiff)
                        Return diffs
                    End If

                    Continue For
                End If

                If Not TryGetZipEntryBytes(expectedMatchEntry, expectedEntryBytes) Then
                    interestingDiff.InnerDiffs.Add(New ZipDiff(expectedMatchEntry.Name, Nothing, expectedEntryBytes, ZipDiffType.ArchiveEntryInvalid))

                    If StopOnFirstDiff Then
                        diffs.Add(interestingDiff)
                        Return diffs
                    End If

                    Continue For
                End If

                If Not TryGetZipEntryCrc(expectedEntryBytes, expectedEntryCrc) Then
                    interestingDiff.InnerDiffs.Add(New ZipDiff(expectedMatchEntry.Name, Nothing, expectedEntryBytes, ZipDiffType.ArchiveEntryInvalid))

                    If StopOnFirstDiff Then
                        diffs.Add(interestingDiff)
                        Return diffs
                    End If

                    Continue For
                End If

                ' Contents are judged by CRC32 only: entries whose checksums agree are treated as
                ' identical without comparing their bytes.
                If Not actualEntryCrc = expectedEntryCrc Then
                    interestingDiff.InnerDiffs.Add(New ZipDiff(actualEntry.Name, actualEntryBytes, expectedEntryBytes, ZipDiffType.ArchiveEntryMismatch))

                    If StopOnFirstDiff Then
                        diffs.Add(interestingDiff)
                        Return diffs
                    End If
                End If
            Next

            If interestingDiff.InnerDiffs.Count > 0 Then
                diffs.Add(interestingDiff)
            End If

            Return diffs
        End Function

        Private Function ShouldIgnore(ByVal zipEntry As IZipEntry, ByVal rulesResolver As ZipDiffRulesResolver) As Boolean
            ' An entry is ignored when the rules resolved for its name include at least one
            ' ZipDiffIgnoreRule.
            Return Not rulesResolver.Resolve(zipEntry.Name).GetRules(Of ZipDiffIgnoreRule)().FirstOrDefault() Is Nothing
        End Function

        Private Function TryExtractZipEntries(ByVal zipBytes() As Byte, ByRef entries As List(Of IZipEntry)) As Boolean
            Return TryExtractZipEntries(New MemoryStream(zipBytes), entries)
        End Function

        Private Function TryExtractZipEntries(ByVal zipStream As MemoryStream, ByRef entries As List(Of IZipEntry)) As Boolean
            ' Any exception from DecompressStreams is turned into a False result, which Analyze
            ' reports as ArchiveInvalid.
            Try
                entries = ZipCompressionTools.DecompressStreams(zipStream)
            Catch ex As Exception
                Return False
            End Try

            Return True
        End Function

        Private Function TryGetZipEntryBytes(ByVal zipEntry As IZipEntry, ByRef zipEntryBytes() As Byte) As Boolean
            Try
                ' If reading the entry's stream throws, the assignment never happens and the ByRef
                ' array stays as the caller passed it, an empty array in Analyze.
                zipEntryBytes = ZipCompressionTools.ReadStreamContent(zipEntry.Stream)
            Catch ex As Exception
                Return False
            End Try

            Return True
        End Function

        Private Function TryGetZipEntryCrc(ByVal zipEntryBytes() As Byte, ByRef crc As UInt32) As Boolean
            Try
                Dim crcAlgorithm = New CRC32()
                ' The computed hash bytes are converted to a UInt32 by BinaryConverter; an
                ' exception in either step yields False.
                crc = BinaryConverter.ToUInt32(crcAlgorithm.ComputeHash(zipEntryBytes))
            Catch ex As Exception
                Return False
            End Try

            Return True
        End Function
    End Class
End Namespace
