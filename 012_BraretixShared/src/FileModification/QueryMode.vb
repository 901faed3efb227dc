' Selects how a file query is read: as XPath, as a regular expression, or as fixed text.
Namespace FileModification

	Public Enum QueryMode
		XPath
		RegularExpression
		Fixed
	End Enum
End Namespace
