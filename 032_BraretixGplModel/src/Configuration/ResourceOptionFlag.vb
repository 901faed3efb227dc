Namespace Configuration
''' <summary>
''' Options a resource type's DefaultResourceModeAttribute may carry beside its ResourceMode bits.
''' No file settles the value: AutoIncrement takes the sign bit, which no ResourceMode member uses.
''' </summary>
<Flags()> _
Public Enum ResourceOptionFlag
	AutoIncrement = &H80000000
End Enum
End Namespace
