Namespace Configuration.IP
	''' <summary>
	''' Classification of IO module source
	''' </summary>
	<System.Flags()>
	Public Enum BacnetIPIOModuleSourceSelection
		Internal = 1     ' Internal device source
		External = 2     ' External such as DUC ...
		''' <summary>
		''' Any is 1 Or 2 = 3. An unset value of 0 names no source.
		''' </summary>
		Any = Internal Or External
	End Enum
End Namespace
