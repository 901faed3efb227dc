Imports System
Imports System.ComponentModel
Imports System.Linq
Imports System.Reflection
Imports Braretix.Shared.Tools

Namespace Model.Configuration.IP.NLight

	''' <summary>
	''' Utilities class for nLight Devices related stuff
	''' </summary>
	Public Class NLightFeatureHelper


		''' <summary>
		''' Gets the value of the <see cref="PoleApplicableAttribute.IsPoleApplicable"/> property of the attribute
		''' associated to the specified feature.
		''' </summary>
		''' <returns>True if the feature can live in each pole, false is not.</returns>
		''' <remarks>If the feature has no pole attribute, e.g. <see cref="PoleApplicableAttribute"/>, false is returned.</remarks>
		Public Shared Function IsFeatureApplicableToPoles(feature As NLightFeature) As Object

			' A value with no named member, such as an undefined value, finds nothing and gives
			' False.
			Dim fi As MemberInfo() = feature.GetType().GetMember(feature.ToString())
			If (fi.Length = 0) Then
				Return False
			End If

			' Only the first PoleApplicableAttribute declared on the member is used.
			Dim poleAttribute As PoleApplicableAttribute = DirectCast(fi(0).GetCustomAttributes(GetType(PoleApplicableAttribute), False).FirstOrDefault(), PoleApplicableAttribute)
			If (poleAttribute Is Nothing) Then
				Return False
			End If

			Return poleAttribute.IsPoleApplicable
		End Function

		''' <summary>
		''' Gets the resource related to the specified feature.
		''' </summary>
		''' <returns>The type of resource related to the feature or null if not found or applicable.</returns>
		Public Shared Function GetFeatureResourceType(feature As NLightFeature) As Type

			Dim fi As MemberInfo() = feature.GetType().GetMember(feature.ToString())
			If (fi.Length = 0) Then
				Return Nothing
			End If

			' Nothing means the member has no MapToResourceAttribute.
			Dim mapToResource As MapToResourceAttribute = DirectCast(fi(0).GetCustomAttributes(GetType(MapToResourceAttribute), False).FirstOrDefault(), MapToResourceAttribute)
			If (mapToResource Is Nothing) Then
				Return Nothing
			End If

			Return mapToResource.ResourceType
		End Function

		''' <summary>
		''' Gets the feature related to the specified resource.
		''' </summary>
		''' <returns>The feature matching the resource type.</returns>
		''' <exception cref="ArgumentException">Raised if the resource type is not mapped to a feature.</exception>
		Public Shared Function GetFeatureFromResource(objectResourceType As Type) As NLightFeature

			' Returns the first feature in enum order whose mapped type is exactly this type. A
			' derived type does not match.
			For Each feature As NLightFeature In [Enum].GetValues(GetType(NLightFeature))
				If (objectResourceType Is GetFeatureResourceType(feature)) Then
					Return feature
				End If
			Next feature

			Throw New ArgumentException(String.Format("The provided object resource type '{0}' is not a nLight feature.", objectResourceType.FullName))
		End Function

		''' <summary>
		''' Tell if the specified feature is applicable to the specified resource type.
		''' </summary>
		''' <param name="feature">The feature</param>
		''' <param name="resourceType">The subject resource type.</param>
		''' <returns>True if the resource can map the feature, else false.</returns>
		Public Shared Function IsFeatureApplicableToResource(feature As NLightFeature, resourceType As Type) As Boolean
			' True when the mapped type equals or derives from resourceType. A feature with no
			' mapped type gives False.
			Return resourceType.IsAssignableFrom(GetFeatureResourceType(feature))
		End Function

		''' <summary>
		''' When False is returned, offset is left untouched.
		''' </summary>
		Public Shared Function GetFeatureObjectIdentifierOffset(feature As NLightFeature, ByRef offset As Integer) As Boolean

			Dim fi As MemberInfo() = feature.GetType().GetMember(feature.ToString())
			If (fi.Length = 0) Then
				Return False
			End If

			Dim att As ObjectIdentifierOffsetAttribute = DirectCast(fi(0).GetCustomAttributes(GetType(ObjectIdentifierOffsetAttribute), False).FirstOrDefault(), ObjectIdentifierOffsetAttribute)
			If (att Is Nothing) Then
				Return False
			Else
				offset = att.Offset
				Return True
			End If

		End Function

		''' <summary>
		''' Either both outputs are set or, on False, neither is.
		''' </summary>
		Public Shared Function GetFeatureObjectIdentifierOffsetRange(feature As NLightFeature, ByRef minOffset As Integer, ByRef maxOffset As Integer) As Boolean

			Dim fi As MemberInfo() = feature.GetType().GetMember(feature.ToString())
			If (fi.Length = 0) Then
				Return False
			End If

			Dim att As ObjectIdentifierOffsetRangeAttribute = DirectCast(fi(0).GetCustomAttributes(GetType(ObjectIdentifierOffsetRangeAttribute), False).FirstOrDefault(), ObjectIdentifierOffsetRangeAttribute)
			If (att Is Nothing) Then
				Return False
			Else
				minOffset = att.MinOffset
				maxOffset = att.MaxOffset
				Return True
			End If

		End Function

		''' <summary>
		''' Gets the user friendly name of the specified feature
		''' </summary>
		''' <returns>The name or string.Empty if the name cannot be found.</returns>
		''' <remarks>The name is available as the <see cref="DescriptionAttribute"/> value of each feature value.</remarks>
		Public Shared Function FormatFeature(feature As NLightFeature) As String
			' Any exception from the description lookup is swallowed and reported as an empty
			' name.
			Try
				Return EnumTools.GetEnumMemberDescription(GetType(NLightFeature), feature)
			Catch ex As Exception
			End Try

			Return String.Empty
		End Function

		''' <summary>
		''' Gets the short name of the specified feature
		''' </summary>
		''' <returns>The name or Enum.ToString if the name cannot be found.</returns>
		''' <remarks>The name is available as the <see cref="FeatureNameAttribute"/> value of each feature value.</remarks>
		Public Shared Function ShortFormatFeature(feature As NLightFeature) As String
			Try
				' Falls back to the member name when there is no FeatureNameAttribute or its name
				' is empty. Empty text comes back only if the lookup throws.
				Dim fi As MemberInfo() = feature.GetType().GetMember(feature.ToString())
				If (fi.Length > 0) Then
					Dim att As FeatureNameAttribute = DirectCast(fi(0).GetCustomAttributes(GetType(FeatureNameAttribute), False).FirstOrDefault(), FeatureNameAttribute)
					If (att IsNot Nothing AndAlso Not String.IsNullOrEmpty(att.Name)) Then
						Return att.Name
					End If
				End If

				' an attribute was not found or the name is empty
				' => use the ToString value
				Return feature.ToString()

			Catch ex As Exception

			End Try
			Return String.Empty
		End Function

		''' <summary>
		''' Gets the user friendly name of the specified pole feature and its associated pole number
		''' </summary>
		''' <returns>String.Empty if the feature does not have a name.</returns>
		Public Shared Function FormatPoleFeature(feature As NLightFeature, poleNumber As Integer) As String

			' Features that do not apply to poles get no name at all, rather than a name without
			' the pole suffix.
			If (Not IsFeatureApplicableToPoles(feature)) Then
				Return String.Empty
			End If

			Dim name As String = FormatFeature(feature)
			If (String.IsNullOrEmpty(name)) Then
				Return String.Empty
			End If

			' Example: description Input and pole 3 give "Input P3".
			Return name & " P" & poleNumber
		End Function

		''' <summary>
		''' Gets the short name of the specified pole feature and its associated pole number.
		''' </summary>
		''' <returns>String.Empty if the feature does not have a name</returns>
		Public Shared Function ShortFormatPoleFeature(feature As NLightFeature, poleNumber As Integer) As String

			If (Not IsFeatureApplicableToPoles(feature)) Then
				Return String.Empty
			End If

			Dim name As String = ShortFormatFeature(feature)
			If (String.IsNullOrEmpty(name)) Then
				Return String.Empty
			End If

			' Unlike FormatPoleFeature there is no space: short name X and pole 3 give XP3.
			Return name & "P" & poleNumber
		End Function

	End Class


End Namespace
