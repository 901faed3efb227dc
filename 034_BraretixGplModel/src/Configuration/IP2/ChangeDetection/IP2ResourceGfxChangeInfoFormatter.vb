' Turns a JsonDiffCollection from comparing expected and actual configuration JSON into a
' ChangeInfo holding readable ChangeDetail rows. FormatJsonDiffs picks the summary. The details
' walk goes depth-first through the diff tree and emits rows only for leaf diffs, which the
' mismatch, missing and unexpected formatters turn into a name, path, description and expected and
' actual strings. Paths are rewritten from JSON path form into slash-separated segments; a leading
' references[n].body is replaced by that reference's url, and the last segment becomes the element
' name. Descriptions for diff types come from a shared table that is built on first use under a
' lock.
Imports System.Text.RegularExpressions
Imports Braretix.Shared.Json
Imports Braretix.Shared.Tools
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.ChangeDetection
    ''' <summary>
    ''' This class allows to convert a JSON diff collection into a change detail collection.
    ''' </summary>
    Public Class IP2ResourceGfxChangeInfoFormatter

#Region " Class Variables "

        ''' <summary>
        ''' Maps each JsonDiffType value, widened to Long, to its description text. It stays Nothing
        ''' until first read.
        ''' </summary>
        Private Shared _DiffTypeDescriptions As Dictionary(Of Long, String) = Nothing
        ''' <summary>
        ''' A dedicated lock object, because the cached field starts as Nothing and cannot be locked
        ''' itself.
        ''' </summary>
        Private Shared _DiffTypeDescriptionsLock As Object = New Object

#End Region

#Region " Construction "


#End Region

#Region " Properties "

        ''' <summary>
        ''' Gets a dictionnary mapping each JsonDiffType value to its description 
        ''' </summary>
        Private Shared ReadOnly Property DiffTypeDescriptions As Dictionary(Of Long, String)
            Get
                '// Ensure lazy-init thread safe
                SyncLock _DiffTypeDescriptionsLock
                    ' Every read takes the lock, so the table is built once even when several
                    ' threads format at the same time.
                    If _DiffTypeDescriptions Is Nothing Then
                        _DiffTypeDescriptions = EnumTools.GetEnumMembersUsingDescription(GetType(JsonDiffType))
                    End If

                    Return _DiffTypeDescriptions
                End SyncLock
            End Get
        End Property

#End Region

#Region " Format "

        ''' <summary>
        ''' Nothing means the comparison failed, and an empty collection means the two sides match.
        ''' Only a non-empty collection yields a mismatch, and that mismatch offers Write and Read
        ''' but not Import.
        ''' </summary>
        Public Shared Function FormatJsonDiffs(diffs As JsonDiffCollection) As ChangeInfo
            If diffs Is Nothing Then
                Return New ChangeInfo("Failed to evaluate differences")
            ElseIf diffs.Count = 0 Then
                Return New ChangeInfo("No differences found")
            Else
                Dim details = IP2ResourceGfxChangeInfoFormatter.FormatJsonDiffsDetails(diffs)
                Return New ChangeInfo("Configuration mismatch", details, New ChangeSynchronizationAction() {ChangeSynchronizationAction.Write, ChangeSynchronizationAction.Read})
            End If
        End Function

        ''' <summary>
        ''' Flattens the tree into one collection, in the same order as the diffs.
        ''' </summary>
        Public Shared Function FormatJsonDiffsDetails(diffs As JsonDiffCollection) As ChangeDetailCollection
            Dim detailsCollection As New ChangeDetailCollection

            For Each diff In diffs
                detailsCollection.AddRange(IP2ResourceGfxChangeInfoFormatter.FormatJsonDiffDetails(diff))
            Next

            Return detailsCollection
        End Function

        ''' <summary>
        ''' A diff with inner diffs contributes only its children's rows, not a row of its own, so
        ''' only leaf diffs become details.
        ''' </summary>
        Private Shared Function FormatJsonDiffDetails(diff As JsonDiff) As ChangeDetailCollection
            '// Get sub diffs
            If diff.InnerDiffs.Any Then
                '// Recurse
                Return IP2ResourceGfxChangeInfoFormatter.FormatJsonDiffsDetails(diff.InnerDiffs)
            End If

            Dim detail As ChangeDetail
            Dim detailsCollection As New ChangeDetailCollection

            ' Diff types not listed below produce an empty collection, so they are left out of the
            ' details without any error.
            Select Case diff.DiffType
                Case JsonDiffType.ObjectMismatch,
                     JsonDiffType.ArrayMismatch,
                     JsonDiffType.DataMismatch,
                     JsonDiffType.KeyedCollectionMismatch,
                     JsonDiffType.ArrayItemMismatch,
                     JsonDiffType.KeyedCollectionItemMismatch,
                     JsonDiffType.ObjectPropertyMismatch,
                     JsonDiffType.DataTypeMismatch

                    detail = IP2ResourceGfxChangeInfoFormatter.FormatJsonDiffMismatchDetail(diff)
                    detailsCollection.Add(detail)

                Case JsonDiffType.ArrayItemMissing,
                     JsonDiffType.KeyedCollectionItemMissing,
                     JsonDiffType.ObjectPropertyMissing

                    detail = IP2ResourceGfxChangeInfoFormatter.FormatJsonDiffMissingDetail(diff)
                    detailsCollection.Add(detail)

                Case JsonDiffType.ArrayItemUnexpected,
                     JsonDiffType.KeyedCollectionItemUnexpected,
                     JsonDiffType.ObjectPropertyUnexpected

                    detail = IP2ResourceGfxChangeInfoFormatter.FormatJsonDiffUnexpectedDetail(diff)
                    detailsCollection.Add(detail)

            End Select

            Return detailsCollection
        End Function

        ''' <summary>
        ''' The name and path come from the Actual token, since both sides exist for a mismatch.
        ''' </summary>
        Private Shared Function FormatJsonDiffMismatchDetail(diff As JsonDiff) As ChangeDetail
            Dim elementName As String = String.Empty
            Dim elementPath As String = String.Empty
            IP2ResourceGfxChangeInfoFormatter.FormatJsonDiffElementNameAndPath(diff, diff.Actual.Path, elementName, elementPath)

            Dim expectedValue As String
            Dim actualValue As String

            ' For property and keyed-item mismatches, both tokens are expected to be JProperty,
            ' and only their values are shown, not their names.
            Select Case diff.DiffType
                Case JsonDiffType.ObjectPropertyMismatch,
                     JsonDiffType.KeyedCollectionItemMismatch

                    expectedValue = JsonDiffTextWritingHelper.FormatValue(TryCast(diff.Expected, JProperty).Value)
                    actualValue = JsonDiffTextWritingHelper.FormatValue(TryCast(diff.Actual, JProperty).Value)

                ' Shows the token kinds instead of values, for example "String" against "Integer".
                Case JsonDiffType.DataTypeMismatch
                    '// Json with different types (differences in schema ...)
                    expectedValue = diff.Expected.Type.ToString
                    actualValue = diff.Actual.Type.ToString

                Case Else
                    expectedValue = JsonDiffTextWritingHelper.FormatValue(diff.Expected)
                    actualValue = JsonDiffTextWritingHelper.FormatValue(diff.Actual)

            End Select

            Return New ChangeDetail(elementName, elementPath, IP2ResourceGfxChangeInfoFormatter.FormatJsonDiffDescription(diff), expectedValue, actualValue)
        End Function

        ''' <summary>
        ''' The name and path come from Expected because the actual side is absent, so the actual
        ''' value stays Nothing. Missing references are tried first.
        ''' </summary>
        Private Shared Function FormatJsonDiffMissingDetail(diff As JsonDiff) As ChangeDetail
            '// Ex.: Check for resource using missing serialized instance
            Dim referenceDetail As ChangeDetail = Nothing
            If IP2ResourceGfxChangeInfoFormatter.TryFormatJsonDiffMissingReferenceDetail(diff, referenceDetail) Then
                Return referenceDetail
            End If

            Dim elementName As String = String.Empty
            Dim elementPath As String = String.Empty
            IP2ResourceGfxChangeInfoFormatter.FormatJsonDiffElementNameAndPath(diff, diff.Expected.Path, elementName, elementPath)

            Dim expectedValue As String
            Dim actualValue As String

            Select Case diff.DiffType
                Case JsonDiffType.ObjectPropertyMissing,
                     JsonDiffType.KeyedCollectionItemMissing

                    expectedValue = JsonDiffTextWritingHelper.FormatValue(TryCast(diff.Expected, JProperty).Value)
                    actualValue = Nothing

                Case Else
                    expectedValue = JsonDiffTextWritingHelper.FormatValue(diff.Expected)
                    actualValue = Nothing

            End Select

            Return New ChangeDetail(elementName, elementPath, IP2ResourceGfxChangeInfoFormatter.FormatJsonDiffDescription(diff), expectedValue, actualValue)
        End Function

        ''' <summary>
        ''' Matches only an ArrayItemMissing whose expected path is exactly references[n] and that
        ''' carries a non-empty "url". The url, rather than the JSON path, gives the name and path,
        ''' and the "body" token is shown as the expected value. For example, url "a/b/c" yields
        ''' name "c" and path "a/b".
        ''' </summary>
        Private Shared Function TryFormatJsonDiffMissingReferenceDetail(diff As JsonDiff, ByRef detail As ChangeDetail) As Boolean
            '// Check for resource with reference to custom rule
            If diff.DiffType <> JsonDiffType.ArrayItemMissing Then
                Return False
            End If

            ' The ^ and $ anchors reject deeper paths such as references[0].body.x, which go
            ' through the general formatter instead.
            Dim match = Regex.Match(diff.Expected.Path, "^references\[(?<Index>\d+)\]$")
            If Not match.Success Then
                Return False
            End If

            Dim reference = String.Empty
            If Not JsonTools.ReadIfAvailable(diff.Expected, "url", reference) Then
                Return False
            End If

            If String.IsNullOrEmpty(reference) Then
                Return False
            End If

            Dim elementName As String = String.Empty
            Dim elementPath As String = String.Empty
            IP2ResourceGfxChangeInfoFormatter.FormatJsonDiffElementNameAndPath(diff, reference, elementName, elementPath)

            Dim expectedValue As String = JsonDiffTextWritingHelper.FormatValue(JsonTools.SelectToken(diff.Expected, "body"))
            Dim actualValue As String = Nothing

            detail = New ChangeDetail(elementName, elementPath, "Reference missing", expectedValue, actualValue)

            Return True
        End Function

        ''' <summary>
        ''' Mirrors the missing case: the name and path come from Actual, and the expected value
        ''' stays Nothing.
        ''' </summary>
        Private Shared Function FormatJsonDiffUnexpectedDetail(diff As JsonDiff) As ChangeDetail
            '// Ex.: Check for resource without reference to instance
            Dim referenceDetail As ChangeDetail = Nothing
            If IP2ResourceGfxChangeInfoFormatter.TryFormatJsonDiffUnexpectedReferenceDetail(diff, referenceDetail) Then
                Return referenceDetail
            End If

            Dim elementName As String = String.Empty
            Dim elementPath As String = String.Empty
            IP2ResourceGfxChangeInfoFormatter.FormatJsonDiffElementNameAndPath(diff, diff.Actual.Path, elementName, elementPath)

            Dim expectedValue As String
            Dim actualValue As String

            Select Case diff.DiffType
                Case JsonDiffType.ObjectPropertyUnexpected,
                     JsonDiffType.KeyedCollectionItemUnexpected

                    expectedValue = Nothing
                    actualValue = JsonDiffTextWritingHelper.FormatValue(TryCast(diff.Actual, JProperty).Value)

                Case Else
                    expectedValue = Nothing
                    actualValue = JsonDiffTextWritingHelper.FormatValue(diff.Actual)

            End Select

            Return New ChangeDetail(elementName, elementPath, IP2ResourceGfxChangeInfoFormatter.FormatJsonDiffDescription(diff), expectedValue, actualValue)
        End Function

        ''' <summary>
        ''' Mirrors the missing-reference check, but for an ArrayItemUnexpected whose actual path is
        ''' references[n]; the actual "body" token is shown.
        ''' </summary>
        Private Shared Function TryFormatJsonDiffUnexpectedReferenceDetail(diff As JsonDiff, ByRef detail As ChangeDetail) As Boolean
            '// Check for resource instance unknown from project
            If diff.DiffType <> JsonDiffType.ArrayItemUnexpected Then
                Return False
            End If

            Dim match = Regex.Match(diff.Actual.Path, "^references\[(?<Index>\d+)\]$")
            If Not match.Success Then
                Return False
            End If

            Dim reference = String.Empty
            If Not JsonTools.ReadIfAvailable(diff.Actual, "url", reference) Then
                Return False
            End If

            If String.IsNullOrEmpty(reference) Then
                Return False
            End If

            Dim elementName As String = String.Empty
            Dim elementPath As String = String.Empty
            IP2ResourceGfxChangeInfoFormatter.FormatJsonDiffElementNameAndPath(diff, reference, elementName, elementPath)

            Dim expectedValue As String = Nothing
            Dim actualValue As String = JsonDiffTextWritingHelper.FormatValue(JsonTools.SelectToken(diff.Actual, "body"))

            detail = New ChangeDetail(elementName, elementPath, "Unexpected reference", expectedValue, actualValue)

            Return True
        End Function

        ''' <summary>
        ''' A diff type absent from the description table gets an empty description rather than an
        ''' error.
        ''' </summary>
        Private Shared Function FormatJsonDiffDescription(diff As JsonDiff) As String
            Dim description As String = String.Empty
            If IP2ResourceGfxChangeInfoFormatter.DiffTypeDescriptions.TryGetValue(CLng(diff.DiffType), description) Then
                Return description
            Else
                Return String.Empty
            End If
        End Function

        ''' <summary>
        ''' Splits a JSON path into an element name (the last segment) and a parent path (the rest,
        ''' joined with "/"), unescaping each segment. An empty path yields an empty name and an
        ''' empty path. Example: "references[0].body.units[1].groups.cfg", where references[0].url
        ''' is "x/y", becomes "x/y/units/1/groups/cfg", giving name "cfg" and path
        ''' "x/y/units/1/groups".
        ''' </summary>
        Private Shared Sub FormatJsonDiffElementNameAndPath(diff As JsonDiff, jsonPath As String, ByRef elementName As String, ByRef elementPath As String)
            Dim path = jsonPath
            If String.IsNullOrEmpty(path) Then
                elementName = String.Empty
                elementPath = String.Empty
                Return
            End If

            '// Transformation of the JSON path in URL path
            ' Ex.: "references[0].body.units[1].groups.gfxMuAnalogPidControllerConfig" -> references/0/body/units/1/groups/gfxMuAnalogPidControllerConfig 
            Call IP2ResourceGfxChangeInfoFormatter.TryReplaceReferenceBodyPathByUrlPath(diff, path)
            ' The transform runs whether or not the reference replacement succeeded, so paths
            ' without a reference prefix are still converted.
            path = IP2ResourceGfxChangeInfoFormatter.TransformJsonPathFormToUrlPathForm(path)

            ' Split always returns at least one element, so the two branches below cover every
            ' case.
            Dim segments = path.Split("/"c).ToList
            If segments.Count = 1 Then
                elementName = IP2ResourceGfxChangeInfoFormatter.UnescapeUriSegment(segments(0))
                elementPath = String.Empty
            ElseIf segments.Count > 1 Then
                elementName = IP2ResourceGfxChangeInfoFormatter.UnescapeUriSegment(segments(segments.Count - 1))
                segments.RemoveAt(segments.Count - 1)

                Dim sb As New Text.StringBuilder
                For Each segment In segments
                    If sb.Length <> 0 Then
                        sb.Append("/")
                    End If
                    sb.Append(IP2ResourceGfxChangeInfoFormatter.UnescapeUriSegment(segment))
                Next
                elementPath = sb.ToString()
            End If
        End Sub

        ''' <summary>
        ''' Reads the references array from the root document of either side, trying Actual first.
        ''' It then swaps the matched references[n].body prefix for that reference's url, turning
        ''' the url's "/" into "." so the later transform turns them back into segments. It returns
        ''' False and leaves the path unchanged when there is no root, no matching prefix or no url.
        ''' </summary>
        Private Shared Function TryReplaceReferenceBodyPathByUrlPath(diff As JsonDiff, ByRef path As String) As Boolean
            '//Search for resource reference in the json diff object itself
            Dim refObj As JToken = If(diff.Actual?.Root, diff.Expected?.Root)

            If refObj Is Nothing Then
                Return False
            End If

            '// Exclude not referenced diff (ex.: arduino platform settings)
            ' Ex.: "references[0].body.units[1].groups.gfxMuAnalogPidControllerConfig.waterLoopParams.gfxMuValveControlConfig.decompensationHum.deadZone.heatValues" -> deadZone.heatValues (+ references[0].body.)
            Dim match = Regex.Match(path, "^(?<Body>references\[(?<Index>\d+)\]\.body).*")
            If Not match.Success Then
                Return False
            End If

            Dim refIndex = CInt(match.Groups("Index").Value)

            ' The JToken conversion gives Nothing when the url token is missing or null, and that
            ' case is rejected below.
            Dim replacement = CType(refObj.SelectToken($"references[{refIndex}].url"), String)
            If String.IsNullOrEmpty(replacement) Then
                Return False
            End If

            Dim actualBody = match.Groups("Body").Value
            ' What remains starts with the "." that followed body, for example ".units[1].groups",
            ' so the concatenation keeps a separator after the url.
            path = path.Remove(0, actualBody.Length)
            path = String.Concat(replacement.Replace("/", "."), path)

            Return True
        End Function

        ''' <summary>
        ''' The order of the replacements matters. "[" becomes "/" first, then "]." collapses to
        ''' "/", then any remaining "." becomes "/". Example: "references[0]" becomes
        ''' "references/0]", and the trailing "]" is removed to give "references/0".
        ''' </summary>
        Private Shared Function TransformJsonPathFormToUrlPathForm(jsonPath As String) As String
            If String.IsNullOrEmpty(jsonPath) Then
                Return String.Empty
            End If

            Dim builder As New Text.StringBuilder(jsonPath)

            '// References array transformation
            builder.Replace("[", "/")
            builder.Replace("].", "/")

            '// Standard property transformation
            builder.Replace(".", "/")
            ' The builder cannot be empty here, because the input is non-empty and each
            ' replacement puts a "/" where it removes characters.
            If CStr(builder(builder.Length - 1)) = "]" Then
                builder.Remove(builder.Length - 1, 1)
            End If

            Return builder.ToString
        End Function

        ''' <summary>
        ''' Percent-decodes a segment, so "a%20b" is shown as "a b".
        ''' </summary>
        Private Shared Function UnescapeUriSegment(segment As String) As String
            Return Uri.UnescapeDataString(segment)
        End Function

#End Region

    End Class
End Namespace
