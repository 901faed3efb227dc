Imports System.Text.RegularExpressions

Namespace Tools
    ''' <summary>
    ''' This class allows to convert a source number in a target type.
    ''' </summary>
    ''' <remarks></remarks>
    Public NotInheritable Class NumberTools

#Region "Constructors"

        ''' <summary>
        ''' Do not allow instance creation for this static class.
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub New()
            ' Do nothing.
        End Sub

#End Region

#Region "Public methods"

        ''' <summary>
        ''' This method tries to convert a source object to a float object.
        ''' </summary>
        ''' <param name="value">The object that must be converted to float.</param>
        ''' <returns>True if conversion is successfully done, otherwise false.</returns>
        ''' <remarks>Each time the conversion is unavailable, NaN is returned.</remarks>
        Public Shared Function TryParseDouble(ByVal value As String, ByRef result As Double) As Boolean
            ' Any exception from ParseDouble, including an overflow while converting the integer
            ' part, yields False with NaN. Parsing the NaN symbol also yields NaN but returns
            ' True.
            Dim ex As Exception

            Try
                result = ParseDouble(value)
                Return True
            Catch ex
                result = Double.NaN
                Return False
            End Try
        End Function

        ''' <summary>
        ''' This method will convert a string to a double number object.
        ''' </summary>
        ''' <param name="value">The string to be converted to a double.</param>        
        ''' <returns>The converted value.</returns>
        ''' <remarks>
        ''' Geer2 conversion shall be complete. Conversion are based on regular expressions. Current 
        ''' Geer2 limitations are:<br/>
        ''' - No limitation when thousands separator is used, <br/>
        ''' - No max limitation.
        ''' </remarks>
        Public Shared Function ParseDouble(ByVal value As String) As Double
            ' Handle empty string.
            If String.IsNullOrEmpty(value) Then
                ' Nothing, an empty string and white space all parse to 0 rather than failing.
                value = String.Empty
            End If
            ' Trim whitespace
            value = value.Trim()
            If String.IsNullOrEmpty(value) Then
                Return 0
            End If

            ' Check often used predefined values.
            If value.Equals(_NanString, StringComparison.InvariantCultureIgnoreCase) Then
                Return Double.NaN
            ElseIf value = "∞" Then
                Return Double.PositiveInfinity
            ElseIf value = "-∞" Then
                Return Double.NegativeInfinity
            ElseIf value.Equals(_InfinityString, StringComparison.InvariantCultureIgnoreCase) OrElse _
                value.Equals(_PositiveSignString & _InfinityString, StringComparison.InvariantCultureIgnoreCase) Then
                Return Double.PositiveInfinity
            ElseIf value.Equals(_NegativeSignString & _InfinityString, StringComparison.InvariantCultureIgnoreCase) Then
                Return Double.NegativeInfinity
            End If

            ' Match for pattern
            Dim match As Match = Regex.Match(value, _ParseDoublePattern, _
                                             RegexOptions.IgnoreCase Or RegexOptions.Compiled)

            ' The pattern is anchored, so the match fails when other text remains. The input
            ' counts as a number only when an integer or fraction part was captured.
            If match.Groups("Left").Success OrElse match.Groups("Right").Success Then
                Return InternalParseDouble(match)
            End If

            ' If regex does not match, parsing is not possible.
            Throw New FormatException("Input string was not in correct format.")
        End Function

        ' Parsing is done in two steps: 
        ' 1) Extraction of Left & Right from source string using regex 
        ' 2) Parsing of Left & Right as integers
        ' Pseudo-code: [-] 0? (Left) . ) (Right) ( (e|E) [-] 0? e (ExponentLeft) ), ( ExponentRight > 0 )
        Private Shared Function InternalParseDouble(ByVal regexMatch As Match) As Double
            Dim exponent As Double
            Dim result As Double
            ' Handle left part.
            Dim leftPart As String = _
                regexMatch.Groups("Left").Value.Replace(NumberTools._GroupSeparator, String.Empty)
            leftPart = leftPart.Replace(" ", "")

            ' Handle right part
            Dim rightPart As String = _
                regexMatch.Groups("Right").Value.Replace(NumberTools._GroupSeparator, String.Empty)
            rightPart = rightPart.Replace(" ", "")

            ' Get the numeric result from left and right parts...
            result = NumberTools.GetNumericValueFromComponents(regexMatch.Groups("Sign").Value, leftPart, rightPart)

            ' Handle exponents.
            If regexMatch.Groups("Exponent").Success Then
                leftPart = _
                    regexMatch.Groups("ExponentLeft").Value _
                              .Replace(NumberTools._GroupSeparator, String.Empty)
                leftPart = leftPart.Replace(" ", "")
                rightPart = _
                    regexMatch.Groups("ExponentRight").Value _
                              .Replace(NumberTools._GroupSeparator, String.Empty)
                rightPart = rightPart.Replace(" ", "")

                exponent = NumberTools.GetNumericValueFromComponents( _
                    regexMatch.Groups("ExponentSign").Value, leftPart, rightPart)
                ' The exponent may have a fraction: 1e2 gives 100, and 2e0.5 gives 2 × 10^0.5.
                result *= Math.Pow(10, exponent)
            End If

            Return result
        End Function

        ' Method to compute the real decimal value from the left and right part.
        Private Shared Function GetNumericValueFromComponents(ByVal sign As String, ByVal leftPart As String, _
                                                              ByVal rightPart As String) As Double
            Dim retVal As Double

            If String.Equals(leftPart, "inf", StringComparison.InvariantCultureIgnoreCase) Then
                retVal = Double.PositiveInfinity
            ElseIf String.Equals(leftPart, _InfinityString, StringComparison.InvariantCultureIgnoreCase) Then
                retVal = Double.PositiveInfinity
            ElseIf String.Equals(leftPart, _NanString.Replace(" ", ""), StringComparison.InvariantCultureIgnoreCase) Then
                retVal = Double.NaN
            ElseIf String.Equals(leftPart, "null", StringComparison.InvariantCultureIgnoreCase) Then
                retVal = Double.NaN
            ElseIf String.Equals(leftPart, "nan", StringComparison.InvariantCultureIgnoreCase) Then
                retVal = Double.NaN
            ElseIf Not String.IsNullOrEmpty(leftPart) Then
                ' Only digits remain here once separators and spaces are removed. They are
                ' converted in the current culture.
                retVal = CType(leftPart, Double)
            End If

            If Not String.IsNullOrEmpty(rightPart) Then
                ' The fraction digits are read as an invariant "0." number and added, so Left 12
                ' and Right 05 give 12.05.
                retVal += Double.Parse("0." & rightPart, System.Globalization.CultureInfo.InvariantCulture)
            End If

            ' Take sign into consideration.
            If sign = System.Globalization.NumberFormatInfo.CurrentInfo.NegativeSign Then
                retVal *= -1
            End If

            Return retVal
        End Function

#End Region

#Region "Private members"

        Private Shared _ParseDoublePattern As String

        Private Shared _GroupSeparator As String
        Private Shared _DecimalSeparator As String
        Private Shared _InfinityString As String
        Private Shared _NanString As String
        Private Shared _NegativeSignString As String = _
            System.Globalization.NumberFormatInfo.CurrentInfo.NegativeSign
        Private Shared _PositiveSignString As String = _
            System.Globalization.NumberFormatInfo.CurrentInfo.PositiveSign

#End Region

        ''' <summary>
        ''' The pattern is built once from the culture current when the type is first used, and
        ''' later culture changes do not affect it. The sign fields are set by their initialisers
        ''' before this body runs, and the pattern depends on them.
        ''' </summary>
        Shared Sub New()
            ' Extract separator info.
            _DecimalSeparator = Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator
            _NanString = Globalization.NumberFormatInfo.CurrentInfo.NaNSymbol.ToLower()
            ' The infinity word comes from the negative infinity symbol with its leading "-"
            ' removed, lowercased like the NaN symbol.
            _InfinityString = _
                Globalization.NumberFormatInfo.CurrentInfo.NegativeInfinitySymbol.ToLower().TrimStart("-"c)
            _GroupSeparator = Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator

            ' Construct
            _ParseDoublePattern = "^\s*(?<Sign>\" & _NegativeSignString & "|\" & _PositiveSignString & ")?\s*"
            _ParseDoublePattern = _ParseDoublePattern & "(?<Left>(null|nan|inf|" & _NanString & "|" & _InfinityString _
                & "|[\d\s" & _GroupSeparator & "]+))?\s*"
            _ParseDoublePattern = _ParseDoublePattern & "(?:\.|\,|\" & _DecimalSeparator & ")?\s*"
            _ParseDoublePattern = _ParseDoublePattern & "(?<Right>[\d\s" & _GroupSeparator & "]+)?\s*"
            _ParseDoublePattern = _ParseDoublePattern & "(?<Exponent>[eE]\s*"
            _ParseDoublePattern = _ParseDoublePattern & "(?<ExponentSign>\" & _NegativeSignString & "|\" & _
                _PositiveSignString & ")?\s*"
            _ParseDoublePattern = _ParseDoublePattern & "(?<ExponentLeft>[\d\s" & NumberTools._GroupSeparator & "]+)?\s*"
            _ParseDoublePattern = _ParseDoublePattern & "(?:\.|\,|\" & NumberTools._DecimalSeparator & ")?\s*"
            _ParseDoublePattern = _ParseDoublePattern & "(?<ExponentRight>[\d\s" & NumberTools._GroupSeparator & "]+)?\s*"
            _ParseDoublePattern = _ParseDoublePattern & ")?\s*$"
        End Sub

    End Class
End Namespace
