Namespace Properties

	''' <summary>
	''' Indicates the precision through which a numeric value must be displayed.
	''' </summary>
	<AttributeUsage(AttributeTargets.Field Or AttributeTargets.Property, AllowMultiple:=False)> _
	Public NotInheritable Class NumericPrecisionAttribute
		Inherits Attribute

        Private m_NumberOfDecimals As Integer
        Public ReadOnly Property NumberOfDecimals() As Integer
            Get
                Return m_NumberOfDecimals
            End Get
        End Property

		''' <summary>
		''' Creates a new instance of the attribute.
		''' </summary>
		''' <param name="numberOfDecimals">Indicates the number of decimals to display.</param>
		Public Sub New(ByVal numberOfDecimals As Integer)
            m_NumberOfDecimals = numberOfDecimals
		End Sub

		''' <summary>
		''' Gets the numeric format to use for this property.
		''' </summary>
		Public Function GetNumericFormat() As String
            ' Group separators with at least one integer digit, e.g. 1234 shows as "1,234".
            Dim format As String = "#,0"

            ' Zero or a negative count keeps whole numbers. For example, 2 gives "#,0.##", so
            ' 1234.5 shows as "1,234.5"; the "#" placeholders drop trailing zeros.
            If NumberOfDecimals > 0 Then
                format &= "."
                For i As Integer = 0 To NumberOfDecimals - 1
                    format &= "#"
                Next
            End If

            Return format
        End Function

        ''' <summary>
        ''' Gets the number of decimals a property is shown with: its NumericPrecisionAttribute's count,
        ''' else (no property or no attribute) 6, the digits a Single holds after the point.
        ''' </summary>
        Public Shared Function GetNumberOfDecimals(ByVal prop As ObjectProperty) As Integer
            Dim precision As NumericPrecisionAttribute = If(prop Is Nothing, Nothing, CType(prop.GetAttribute(GetType(NumericPrecisionAttribute)), NumericPrecisionAttribute))
            Return If(precision Is Nothing, 6, precision.NumberOfDecimals)
        End Function

	End Class

End Namespace
