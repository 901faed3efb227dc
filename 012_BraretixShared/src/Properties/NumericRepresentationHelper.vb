Imports Braretix.Shared.Properties

Namespace Properties
	''' <summary>
	''' Provides base services for working with numeric representation.
	''' </summary>
	Public Class NumericRepresentationHelper
		''' <summary>
		''' Tries to parse the specified string as a number.
		''' </summary>
		''' <param name="value">The string to be parsed as a number.</param>
		''' <param name="representation">The numeric representation used to parse the number.</param>
		''' <param name="result">The parsed value (if parsing succeeded).</param>
		''' <returns><c>True</c> if parsing succeeded, otherwise <c>False</c>.</returns>
		Public Shared Function TryParseNumber(value As String, representation As NumericRepresentation, ByRef result As Long) As Boolean
			' Any representation other than Binary or Hexadecimal falls to the decimal branch.
			' Every conversion failure (bad digits, overflow) returns False, and result is then
			' left unchanged.
			Select Case representation
				Case NumericRepresentation.Binary
					Try
						' Base 2 and base 16 parsing read the digits as two's complement, so 64
						' ones, or "FFFFFFFFFFFFFFFF" in hexadecimal, give -1.
						result = Convert.ToInt64(value, 2)
						Return True
					Catch ex As Exception
						Return False
					End Try
				Case NumericRepresentation.Hexadecimal
					Try
						result = Convert.ToInt64(value, 16)
						Return True
					Catch ex As Exception
						Return False
					End Try
				Case Else
					Try
						' Decimal parsing uses the current culture.
						result = Convert.ToInt64(value)
						Return True
					Catch ex As Exception
						Return False
					End Try
			End Select
		End Function

		''' <summary>
		''' Returns the string representation of the specified value, using the specified numeric representation.
		''' </summary>
		''' <param name="value">The value to be converted to its string representation.</param>
		''' <param name="representation">The numeric representation used to convert the value.</param>
		''' <returns>A string representation of the value.</returns>
		Public Shared Function NumberToString(value As Long, representation As NumericRepresentation) As String
			Select Case representation
				Case NumericRepresentation.Binary
					' Negative values come out as the full 64-digit two's complement, so -1
					' becomes 64 ones.
					Return Convert.ToString(value, 2)
				Case NumericRepresentation.Hexadecimal
					' Hex digits are upper-cased; parsing accepts either case. For example, 255
					' gives "FF".
					Return Convert.ToString(value, 16).ToUpper()
				Case Else
					Return value.ToString()
			End Select
		End Function
	End Class
End Namespace
