' Week ranks within a month, from First = 1 to Last = 5.
Namespace Configuration.Common
	Public Enum WeekRankOfMonth
		First = 1
		Second
		Third
		Fourth
		Last
	End Enum
End Namespace
