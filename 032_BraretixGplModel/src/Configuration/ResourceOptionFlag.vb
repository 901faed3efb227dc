Namespace Configuration
''' <summary>
''' Options a resource type's DefaultResourceModeAttribute may carry beside its ResourceMode bits.
''' No file settles the value: AutoIncrement takes a bit no ResourceMode member uses.
''' </summary>
<Flags()> _
Public Enum ResourceOptionFlag
	AutoIncrement = 2 ^ 30
End Enum
End Namespace
