''' <summary>
''' Static queries over a ReferenceAnalysisResult. ReferenceType values are tested as bit flags, so
''' a filter that combines several kinds matches a reference of any of those kinds. GetReferenced
''' and GetUnreferenced wrap their matches in ReferenceableInfo objects that share the result's
''' lists. The description helpers join per-reference texts with commas. UpdateReferences runs each
''' reference's Update, then runs PostUpdate once for each distinct post-update key.
''' </summary>
Public Class ReferenceAnalysisResultHelper

    ''' <summary>
    ''' True when any reference of the item shares a flag with referenceType; an item absent from
    ''' the result, or a zero filter, gives False.
    ''' </summary>
    Public Shared Function IsReferenced(result As ReferenceAnalysisResult, referenceable As IReferenceable, referenceType As ReferenceType) As Boolean
        If result.References.ContainsKey(referenceable) Then
            For Each reference As IReference In result.References.Item(referenceable)
                If ((reference.ReferenceType And referenceType) > 0) Then
                    Return True
                End If
            Next
        End If
        Return False
    End Function

    ''' <summary>
    ''' Counts every reference, whatever its kind.
    ''' </summary>
    Public Shared Function IsReferenced(result As ReferenceAnalysisResult, referenceable As IReferenceable) As Boolean
        If (Not result.References.ContainsKey(referenceable)) Then
            Return False
        Else
            Return (result.References.Item(referenceable).Count > 0)
        End If
    End Function

    ''' <summary>
    ''' Tests the reference returned by predicate against a fixed flag mask; a Nothing reference
    ''' gives False.
    ''' </summary>
    Public Shared Function IsReferenced(result As ReferenceAnalysisResult, referenceable As IReferenceable, predicate As Func(Of IReference)) As Boolean
        Dim allReferences As IReference = predicate.Invoke()
        If (allReferences Is Nothing) Then
            Return False
        Else
            Return ((allReferences.ReferenceType And 3) > 0)
        End If
    End Function

    ''' <summary>
    ''' Items that are absent from the result are skipped, because IsReferenced returns False for
    ''' them.
    ''' </summary>
    Public Shared Function GetReferenced(result As ReferenceAnalysisResult, referenceType As ReferenceType, referenceables As IEnumerable(Of IReferenceable)) As List(Of ReferenceableInfo)
        Dim allItems As List(Of ReferenceableInfo) = New List(Of ReferenceableInfo)
        For Each referenceable As IReferenceable In referenceables
            If IsReferenced(result, referenceable, referenceType) Then
                allItems.Add(New ReferenceableInfo(referenceable, result.References.Item(referenceable)))
            End If
        Next
        Return allItems
    End Function

    ''' <summary>
    ''' Keeps items that are present in the result and hold no reference of the excluded kinds, so
    ''' an item with an empty list is always kept. Items absent from the result are left out rather
    ''' than counted as unreferenced.
    ''' </summary>
    Public Shared Function GetUnreferenced(result As ReferenceAnalysisResult, excludedReferenceType As ReferenceType, referenceables As IEnumerable(Of IReferenceable)) As List(Of ReferenceableInfo)
        Dim allItems As List(Of ReferenceableInfo) = New List(Of ReferenceableInfo)
        For Each referenceable As IReferenceable In referenceables
            If (result.References.ContainsKey(referenceable) AndAlso
                Not IsReferenced(result, referenceable, excludedReferenceType)) Then
                ' The ReferenceableInfo holds the result's own list, not a copy.
                allItems.Add(New ReferenceableInfo(referenceable, result.References.Item(referenceable)))
            End If
        Next
        Return allItems
    End Function

    ''' <summary>
    ''' Matching descriptions are joined with commas, and Trim then removes commas from both ends,
    ''' including any that end the descriptions themselves. If nothing matches, the result is an
    ''' empty string.
    ''' </summary>
    Public Shared Function GetReferenceableDescription(items As List(Of IReference), referenceType As ReferenceType) As String
        Dim resultStr As String = String.Empty
        For Each item As IReference In items
            If ((item.ReferenceType And referenceType) > 0) Then
                resultStr = resultStr + item.GetReferenceableDescription() + ","
            End If
        Next
        Return resultStr.Trim(",")
    End Function

    ''' <summary>
    ''' Uses the same joining rule as GetReferenceableDescription, applied to each reference's type
    ''' description.
    ''' </summary>
    Public Shared Function GetReferenceTypeDescription(items As List(Of IReference), referenceType As ReferenceType) As String
        Dim resulStr As String = String.Empty
        For Each item As IReference In items
            If ((item.ReferenceType And referenceType) > 0) Then
                resulStr = resulStr + item.GetReferenceTypeDescription() + ","
            End If
        Next
        Return resulStr.Trim(",")
    End Function

    Public Shared Function GetReferences(result As ReferenceAnalysisResult, referenceable As IReferenceable) As List(Of IReference)
        Return Nothing
    End Function

    Public Shared Function GetReferences(result As ReferenceAnalysisResult, referenceable As IReferenceable, predicate As Func(Of IReference)) As List(Of IReference)
        Return Nothing
    End Function

    Public Shared Function GetReferences(result As ReferenceAnalysisResult, referenceable As IEnumerable(Of IReferenceable)) As Dictionary(Of IReferenceable, List(Of IReference))
        Return Nothing
    End Function

    Public Shared Function GetReferences(result As ReferenceAnalysisResult, referenceable As IEnumerable(Of IReferenceable), predicate As Func(Of IReference)) As List(Of IReference)
        Return Nothing
    End Function

    ''' <summary>
    ''' Every reference's Update runs, across all items, before any PostUpdate runs. References that
    ''' need a post-update are keyed by GetPostUpdateKey, so among several sharing a key only the
    ''' last one seen gets PostUpdate. A Nothing key makes the dictionary throw.
    ''' </summary>
    Public Shared Sub UpdateReferences(output As ReferenceAnalysisResult)
        Dim postUpdateReferences As Dictionary(Of Object, IReference) = New Dictionary(Of Object, IReference)()
        For Each referencesInfo As List(Of IReference) In output.References.Values
            For Each read As IReference In referencesInfo
                read.Update()
                If (read.NeedPostUpdate) Then
                    postUpdateReferences.Item(read.GetPostUpdateKey()) = read
                End If
            Next
        Next
        For Each postUpdateReference As IReference In postUpdateReferences.Values
            postUpdateReference.PostUpdate()
        Next
    End Sub

End Class
