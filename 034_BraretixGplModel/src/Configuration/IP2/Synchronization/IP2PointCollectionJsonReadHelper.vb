' Rebuilds a list of point components from the JSON object under "points" while reusing existing
' instances where it can. It records each current point's index, clears the list, then pairs JSON
' entries with old points. It tries the "$runtime" id through PointRuntimeIdProvider first, then
' the name, and leaves the rest unpaired. Paired points return in their old order and are updated
' in place. Unpaired entries follow in name order as new instances, with an id from "$runtime" or
' from PointIdGenerator.
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Shared.Json
Imports Braretix.Shared.ObjectRead
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization
	Public Class IP2PointCollectionJsonReadHelper(Of TElement As {IIPPointComponent})
#Region "Constant(s)"
		''' <summary>
		''' SelectToken path to the points object and the per-point key holding its runtime id; both
		''' may be changed before reading.
		''' </summary>
		Public Property CollectionJsonName As String = "points"
		Public Property RuntimePropertyJsonName As String = "$runtime"
#End Region

#Region "Member(s)"
		Private _Collection As IList
#End Region

#Region "Property(ies)"
		Public ReadOnly Property Collection As IList
			Get
				Return _Collection
			End Get
		End Property

		Public Property PointRuntimeIdProvider As IIP2PointComponentRuntimeIdProvider

		Public Property PointIdGenerator As IIPPointComponentIdGenerator

		Public Property ReaderResolver As ObjectReaderResolver
#End Region

#Region "Constructor(s)"
		Public Sub New(collection As IList)
			_Collection = collection
		End Sub
#End Region

#Region "Method(s)"
		''' <summary>
		''' Returns False and leaves Collection untouched when no "points" token exists; a token
		''' that is not a JSON object makes the DirectCast throw InvalidCastException.
		''' </summary>
		Public Function ReadPointsFromJObjectIfAvailable(node As JContainer) As Boolean
			ValidateCanRead()

			Dim elementsNode = DirectCast(node.SelectToken(CollectionJsonName), JObject)
			If elementsNode Is Nothing Then
				Return False
			End If

			' Captured before Clear so old instances and positions survive; for example, [A, B, C]
			' gives {A:0, B:1, C:2}.
			Dim previousPointInfo As Dictionary(Of TElement, Integer) = GatherPointsCollectionInfo()

			Collection.Clear()

			Dim elementProperties As List(Of JProperty) = GetCollectionElementPropertiesFromJObject(elementsNode)

			Dim elementsReadInfo As List(Of (elementProperty As JProperty, previousPointComponent As TElement, previousPointComponentPosition As Integer)) = GetPointElementsReadInfo(elementProperties, previousPointInfo)

			ReadPointElements(elementsReadInfo)

			Return True
		End Function
#End Region

#Region "Private Method(s)"
		Private Sub ValidateCanRead()
			If Collection Is Nothing Then
				Throw New ArgumentNullException($"{NameOf(Collection)} member property cannot be null.")
			End If

			If PointIdGenerator Is Nothing Then
				Throw New ArgumentNullException($"{NameOf(PointIdGenerator)} member property cannot be null.")
			End If

			If PointRuntimeIdProvider Is Nothing Then
				Throw New ArgumentNullException($"{NameOf(PointRuntimeIdProvider)} member property cannot be null.")
			End If
		End Sub

		Private Function GatherPointsCollectionInfo() As Dictionary(Of TElement, Integer)
			Dim info As New Dictionary(Of TElement, Integer)()

			For index As Integer = 0 To Collection.Count - 1
				Dim point As TElement = CType(Collection(index), TElement)

				info(point) = index
			Next

			Return info
		End Function

		Private Function GetCollectionElementPropertiesFromJObject(elementsNode As JObject) As List(Of JProperty)
			Return elementsNode _
				.Properties() _
				.Where(Function(p)
						   ' Properties whose name starts with "$" are never read as points.
						   Return Not p.Name.StartsWith("$")
					   End Function) _
				.ToList()
		End Function

		''' <summary>
		''' Each pass removes what it pairs from the working copies, so each property and each point
		''' is paired at most once and runtime-id matches beat name matches. Example: old [A, B],
		''' with JSON entries x (runtime id of B), A and z. This yields (A,0), (x,1) and
		''' (z,MaxValue), read in that order.
		''' </summary>
		Private Function GetPointElementsReadInfo(elementProps As List(Of JProperty),
												  previousPointInfo As Dictionary(Of TElement, Integer)) As List(Of (elementProperty As JProperty, previousPointComponent As TElement, previousPointComponentPosition As Integer))
			Const NonDefinedPosition As Integer = Integer.MaxValue

			Dim info As New List(Of (elementProperty As JProperty, previousPointComponent As TElement, previousPointComponentPosition As Integer))

			Dim propertyList As New List(Of JProperty)(elementProps)
			Dim pointList As New List(Of TElement)(previousPointInfo.Keys)

			info.AddRange(GetPointElementsReadInfoMatchingRuntimeIdentifiers(propertyList, pointList, previousPointInfo))
			info.AddRange(GetPointElementsReadInfoMatchingNames(propertyList, pointList, previousPointInfo))
			info.AddRange(GetUnmatchedPointElementsReadInfo(propertyList))

			info.Sort(Function(a, b)
						  ' Comparer.Default compares the property names with current-culture
						  ' rules.
						  Dim result As Integer = Comparer.Default.Compare(a.previousPointComponentPosition, b.previousPointComponentPosition)
						  If result = 0 AndAlso a.previousPointComponentPosition = NonDefinedPosition Then
							  Return Comparer.Default.Compare(a.elementProperty.Name, b.elementProperty.Name)
						  End If

						  Return result
					  End Function)

			Return info
		End Function

		Private Function GetPointElementsReadInfoMatchingRuntimeIdentifiers(elementProps As List(Of JProperty),
																			previousPoints As List(Of TElement),
																			previousPointPos As Dictionary(Of TElement, Integer)) As List(Of (elementProperty As JProperty, previousPointComponent As TElement, previousPointComponentPosition As Integer))
			Dim info As New List(Of (elementProperty As JProperty, previousPointComponent As TElement, previousPointComponentPosition As Integer))

			' Iterating a ToList snapshot lets the loop remove from elementProps safely.
			For Each prop In elementProps.ToList()
				Dim runtimeIds As Integer
				' Entries with no "$runtime" or a non-numeric one fall through to name matching.
				If Integer.TryParse(prop.Value?.SelectToken(RuntimePropertyJsonName), runtimeIds) Then
					Dim point = previousPoints.FirstOrDefault(Function(p) PointRuntimeIdProvider.GetPointRuntimeId(p) = runtimeIds)

					If point IsNot Nothing Then
						Dim pointPos = previousPointPos(point)

						info.Add((prop, point, pointPos))

						elementProps.Remove(prop)
						previousPoints.Remove(point)
					End If
				End If
			Next

			Return info
		End Function

		Private Function GetPointElementsReadInfoMatchingNames(elementProps As List(Of JProperty),
															   previousPoints As List(Of TElement),
															   previousPointPos As Dictionary(Of TElement, Integer)) As List(Of (elementProperty As JProperty, previousPointComponent As TElement, previousPointComponentPosition As Integer))
			Dim info As New List(Of (elementProperty As JProperty, previousPointComponent As TElement, previousPointComponentPosition As Integer))

			For Each prop In elementProps.ToList()
				Dim point = previousPoints.FirstOrDefault(Function(p) String.Equals(p.Name.Value, prop.Name))

				If point IsNot Nothing Then
					Dim pointPos = previousPointPos(point)

					info.Add((prop, point, pointPos))

					elementProps.Remove(prop)
					previousPoints.Remove(point)
				End If
			Next

			Return info
		End Function

		Private Function GetUnmatchedPointElementsReadInfo(elementProps As List(Of JProperty)) As List(Of (elementProperty As JProperty, previousPointComponent As TElement, previousPointComponentPosition As Integer))
			Dim info As New List(Of (elementProperty As JProperty, previousPointComponent As TElement, previousPointComponentPosition As Integer))

			For Each prop In elementProps.ToList()
				info.Add((prop, Nothing, Integer.MaxValue))

				elementProps.Remove(prop)
			Next

			Return info
		End Function

		Private Sub ReadPointElements(elementsReadInfo As List(Of (elementProperty As JProperty, previousPointComponent As TElement, previousPointComponentPosition As Integer)))
			' Ids of paired points are reserved first. usedPointIds adds the nonzero
			' runtime-derived ids of new entries, and PointIdGenerator must avoid this whole set.
			Dim existingPointIds As List(Of Integer) = elementsReadInfo _
				.Where(Function(info)
						   Return info.previousPointComponent IsNot Nothing
					   End Function) _
				.Select(Function(info)
							Return info.previousPointComponent.Id.Value
						End Function) _
				.ToList()

			Dim addedPointIds As List(Of Integer) = elementsReadInfo _
				.Where(Function(info)
						   Return info.previousPointComponent Is Nothing
					   End Function) _
				.Select(Function(info)
							Return PointRuntimeIdProvider.GetPointIdFromRuntimeId(JsonTools.Read(Of Integer)(info.elementProperty.Value, RuntimePropertyJsonName, 0))
						End Function) _
				.Where(Function(pointId)
						   Return pointId <> 0 AndAlso Not existingPointIds.Contains(pointId)
					   End Function) _
				.ToList()

			Dim usedPointIds As List(Of Integer) = existingPointIds.Union(addedPointIds).ToList()

			For Each elementInfo In elementsReadInfo
				Dim prop As JProperty = elementInfo.elementProperty
				Dim element As TElement = elementInfo.previousPointComponent

				If element IsNot Nothing Then
					' Reading into the old instance keeps the same object in Collection.
					ObjectJsonHelper.ReadFromJToken(element, prop.Value, ReaderResolver)

					Collection.Add(element)
				Else
					' TElement needs a public parameterless constructor, else Activator throws
					' MissingMethodException.
					Dim newElement As TElement = Activator.CreateInstance(Of TElement)()

					ObjectJsonHelper.ReadFromJToken(newElement, prop.Value, ReaderResolver)

					Dim pointId As Integer = PointRuntimeIdProvider.GetPointIdFromRuntimeId(JsonTools.Read(Of Integer)(elementInfo.elementProperty.Value, RuntimePropertyJsonName, 0))
					' If two new entries map to the same id, say 7, the first read keeps 7 unless
					' an already added point has it, and the second gets a generated id.
					If pointId <> 0 AndAlso Not IsPointIdAlreadyUsed(pointId) Then
						newElement.Id.FastSetValue(pointId)
					Else
						PointIdGenerator.GeneratePointId(newElement, usedPointIds)
					End If

					Collection.Add(newElement)
				End If
			Next
		End Sub

		''' <summary>
		''' Scans only points re-added during this read, not the previous list.
		''' </summary>
		Private Function IsPointIdAlreadyUsed(pointId As Integer) As Boolean
			For Each point As TElement In Collection
				If point.Id.Value = pointId Then
					Return True
				End If
			Next

			Return False
		End Function
#End Region
	End Class
End Namespace
