' Describes one member to match when EnumerationHelper.GetEnumeration searches its managers by
' members.
Namespace CustomEnumerations
	Public Class EnumMemberLookupInfo
		Public Property LookupMethod As EnumLookupMethod = EnumLookupMethod.ByMemberValue
		Public Property NumericValue As Double? = Nothing
		Public Property TextValue As String = Nothing
	End Class
End Namespace
