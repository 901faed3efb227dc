' Lists the number bases in which a numeric property value can be represented.
Namespace Properties

#Region "Indicates the possible representations in the property value"

	Public Enum NumericRepresentation
		[Decimal]
		Binary
		Hexadecimal
	End Enum
#End Region

End Namespace
