' Converts between a single integer object identifier and the owner identifier, nLight feature and
' optional pole number it encodes. The encoding is the feature's minimum identifier, plus owner
' times 100, plus a feature offset. Identifier bounds come from an ObjectIdentifierRangeAttribute
' on the feature's resource type, falling back to 100000 to 299999. DecomposeObjectIdentifier
' reverses ComposeObjectIdentifier by finding the range that contains the identifier and then the
' feature whose offset matches.
Namespace Model.Configuration.IP.NLight

    Public Class NLightObjectIdentifierHelper

        Public Const DefaultMinIdentifier As Integer = 100000
        Public Const DefaultMaxIdentifier As Integer = 299999

        Public Const OwnerOffsetMultiplier As Integer = 100

        Public Const MinPoleNumber As Integer = 1
        Public Const MaxPoleNumber As Integer = 9


        ''' <summary>
        ''' Pole features need a pole from 1 to 9 and use the start of their offset range plus the
        ''' pole; other features use their single offset. Example in the default range: owner 5 with
        ''' offset 3 gives 100000 + 500 + 3 = 100503, and a pole feature with range start 10 and
        ''' pole 2 gives 100512. Owner 2000 would give 300003, above 299999, so it throws.
        ''' </summary>
        Public Shared Function ComposeObjectIdentifier(ownerIdentifier As Integer, feature As NLightFeature, poleNumber As Integer?) As Integer

            Dim offsetBase = ownerIdentifier * OwnerOffsetMultiplier

            Dim featureOffset As Integer
            If NLightFeatureHelper.IsFeatureApplicableToPoles(feature) Then
                If Not poleNumber.HasValue Then
                    Throw New ArgumentNullException("poleNumber", String.Format("nLight feature '{0}' requires a pole number to be composed.", feature.ToString()))
                End If
                If poleNumber < MinPoleNumber OrElse poleNumber > MaxPoleNumber Then
                    Throw New ArgumentException(String.Format("Invalid pole number of {0}. Value must be between {1} and {2}", poleNumber, MinPoleNumber, MaxPoleNumber), "poleNumber")
                End If

                Dim minFeatureOffset As Integer
                Dim maxFeatureOffset As Integer
                If Not NLightFeatureHelper.GetFeatureObjectIdentifierOffsetRange(feature, minFeatureOffset, maxFeatureOffset) Then
                    Throw New InvalidOperationException(String.Format("nLight feature '{0}' does not provide an ObjectIdentifierOffsetRange", feature.ToString()))
                End If

                featureOffset = minFeatureOffset + poleNumber.Value
            Else
                If Not NLightFeatureHelper.GetFeatureObjectIdentifierOffset(feature, featureOffset) Then
                    Throw New InvalidOperationException(String.Format("nLight feature '{0}' does not provide an ObjectIdentifierOffset", feature.ToString()))
                End If
            End If

            Dim minIdentifier = GetFeatureMinIdentifier(feature)
            Dim maxIdentifier = GetFeatureMaxIdentifier(feature)

            Dim deviceIdentifier = minIdentifier + offsetBase + featureOffset
            If deviceIdentifier < minIdentifier OrElse deviceIdentifier > maxIdentifier Then
                Throw New InvalidOperationException(String.Format("Invalid nLight object identifier. Value must be between {0} and {1}", minIdentifier, maxIdentifier))
            End If
            Return deviceIdentifier
        End Function

        ''' <summary>
        ''' Falls back to the default when the feature has no resource type or that type carries no
        ''' range attribute; inherited attributes are included in the search.
        ''' </summary>
        Public Shared Function GetFeatureMinIdentifier(feature As NLightFeature) As Integer
            Dim featureResourceType = NLightFeatureHelper.GetFeatureResourceType(feature)
            If featureResourceType Is Nothing Then
                Return DefaultMinIdentifier
            End If

            Dim objectRangeAttribute = featureResourceType.GetCustomAttributes(True).OfType(Of ObjectIdentifierRangeAttribute)().FirstOrDefault()
            If objectRangeAttribute Is Nothing Then
                Return DefaultMinIdentifier
            End If
            Return objectRangeAttribute.MinIdentifier
        End Function

        ''' <summary>
        ''' Same lookup as GetFeatureMinIdentifier, returning the upper bound instead.
        ''' </summary>
        Public Shared Function GetFeatureMaxIdentifier(feature As NLightFeature) As Integer
            Dim featureResourceType = NLightFeatureHelper.GetFeatureResourceType(feature)
            If featureResourceType Is Nothing Then
                Return DefaultMaxIdentifier
            End If

            Dim objectRangeAttribute = featureResourceType.GetCustomAttributes(True).OfType(Of ObjectIdentifierRangeAttribute)().FirstOrDefault()
            If objectRangeAttribute Is Nothing Then
                Return DefaultMaxIdentifier
            End If
            Return objectRangeAttribute.MaxIdentifier
        End Function

        ''' <summary>
        ''' Builds the distinct identifier ranges over all features and takes the first one
        ''' containing the identifier, in enum order. Example: 100512 in the default range gives
        ''' owner floor(512 / 100) = 5 and remainder 12. Features sharing that range are then tried
        ''' in enum order: a pole feature matches if 12 lies within its offset range, giving pole 12
        ''' minus the range start. Any other feature needs an exact offset match. Returns False,
        ''' leaving the ByRef outputs untouched, when nothing matches.
        ''' </summary>
        Public Shared Function DecomposeObjectIdentifier(identifier As Integer, ByRef ownerIdentifier As Integer, ByRef feature As NLightFeature, ByRef poleNumber As Integer?) As Boolean
            Dim minMaxRanges As New List(Of Tuple(Of Integer, Integer))()
            For Each feat As NLightFeature In [Enum].GetValues(GetType(NLightFeature))
                Dim minId = GetFeatureMinIdentifier(feat)
                Dim maxId = GetFeatureMaxIdentifier(feat)
                If Not minMaxRanges.Any(Function(r) r.Item1 = minId AndAlso r.Item2 = maxId) Then
                    minMaxRanges.Add(New Tuple(Of Integer, Integer)(minId, maxId))
                End If
            Next
            Dim range = minMaxRanges.FirstOrDefault(Function(r) identifier >= r.Item1 AndAlso identifier <= r.Item2)
            If range IsNot Nothing Then
                Dim ownerId As Integer = CInt(Math.Floor((identifier - range.Item1) / OwnerOffsetMultiplier))
                Dim featIdentifier As Integer = identifier - range.Item1 - (ownerId * OwnerOffsetMultiplier)
                For Each feat As NLightFeature In [Enum].GetValues(GetType(NLightFeature))
                    Dim minId = GetFeatureMinIdentifier(feat)
                    Dim maxId = GetFeatureMaxIdentifier(feat)
                    If range.Item1 = minId AndAlso range.Item2 = maxId Then
                        If NLightFeatureHelper.IsFeatureApplicableToPoles(feat) Then
                            Dim minFeat As Integer
                            Dim maxFeat As Integer
                            If Not NLightFeatureHelper.GetFeatureObjectIdentifierOffsetRange(feat, minFeat, maxFeat) Then
                                Throw New InvalidOperationException(String.Format("nLight feature '{0}' does not provide an ObjectIdentifierOffsetRange", feat.ToString()))
                            End If
                            If featIdentifier >= minFeat AndAlso featIdentifier <= maxFeat Then
                                ownerIdentifier = ownerId
                                feature = feat
                                poleNumber = featIdentifier - minFeat
                                Return True
                            End If
                        Else
                            Dim offset As Integer
                            If Not NLightFeatureHelper.GetFeatureObjectIdentifierOffset(feat, offset) Then
                                Throw New InvalidOperationException(String.Format("nLight feature '{0}' does not provide an ObjectIdentifierOffset", feat.ToString()))
                            End If
                            If featIdentifier = offset Then
                                ownerIdentifier = ownerId
                                feature = feat
                                poleNumber = Nothing
                                Return True
                            End If
                        End If
                    End If
                Next
            End If
            Return False
        End Function

    End Class
End Namespace
