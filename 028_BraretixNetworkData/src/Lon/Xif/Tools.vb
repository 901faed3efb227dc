Imports System.Text
Imports Braretix.Shared.Runtime

Namespace Lon.Xif

    Friend NotInheritable Class Tools

        ''' <summary>
        ''' Stands for a 0 byte. ConvertStringToByteArray writes 0 wherever this character appears,
        ''' and GetSiDataBuffer uses it to end text.
        ''' </summary>
        Public Shared UniversalChar As Char = "¤"


        ''' <summary>
        ''' Converts string user value in a byte array.
        ''' </summary>
        ''' <param name="values"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function LoadValues(ByVal values As String) As Byte()
            ' Parses hex bytes written as "0x12, 0x34", "\x12 \x34", "12 34" or packed as "1234".
            ' Null or empty input returns Nothing. Input holding only spaces or separators fails
            ' on the empty token.
            If String.IsNullOrEmpty(values) Then
                Return Nothing
            End If

            values = values.Replace(Environment.NewLine, "")

            ''Definition of the possible prefix used for serctiing byte values in a string.
            values = System.Text.RegularExpressions.Regex.Replace(values.ToLower, "(0x)|(\\x)|,", " ")
            ''Remove all the multiple space and replace with one
            values = System.Text.RegularExpressions.Regex.Replace(values, "\s+", " ")

            Dim pattern As String = values.Trim

            Dim data() As String = pattern.Split(CChar(" "))

            ''The value that will contains the string user value that is a only a numbers without any space
            ''each byte is separate by one space. 
            Dim numbers As String
            ' Any run of three or more word characters switches every token to two-character
            ' splitting. Example: "1234 5" gives 0x12, 0x34, 0x05.
            Dim match As System.Text.RegularExpressions.Match = _
                System.Text.RegularExpressions.Regex.Match(values, "^(\s|\w)*(?<LongValue>\w{3})(\s|\w)*$")

            If (match.Groups("LongValue").Success) Then
                numbers = String.Empty

                For Each value In data
                    numbers &= " " & GetSeparatedValue(value)
                Next

                data = numbers.Trim.Split(CChar(" "))
            End If

            Dim results(data.Length - 1) As Byte

            For i As Integer = 0 To data.Length - 1
                Try
                    ' Each token must be a hex value no greater than FF. Anything else is logged
                    ' and rethrown wrapped in InvalidXifFormatException, so one bad token rejects
                    ' the whole input.
                    results(i) = CByte("&H" & data(i))
                Catch ex As Exception
                    Dim err = New InvalidXifFormatException(String.Format("Configuration Property cannot be set value by the input data({0}): '{1}'. The error was:", CStr(i), data(i)), ex)

                    ErrorManager.LogErrorBackgroundOnly(err)

                    Throw err
                End Try
            Next

            Return results
        End Function

        ''' <summary>
        ''' Gets space separated values from a number string without space
        ''' </summary>
        ''' <param name="data">Represents the number string without spaces</param>
        ''' <returns>an number string containts space after each two values</returns>
        ''' <remarks></remarks>
        Private Shared Function GetSeparatedValue(ByVal data As String) As String
            If data.Length <= 2 Then
                Return data
            End If

            ' An odd-length token is padded at the end, not the front: "123" gives 12 30.
            ' ConvertToArray pads at the front instead.
            If ((data.Length And 1) > 0) Then
                data = data & "0"
            End If

            Dim newData As String = String.Empty

            For index As Integer = 0 To data.Length - 1 Step 2
                newData &= " " & data.Substring(index, 2)
            Next

            Return newData.Trim

        End Function

#Region "String Convertion"

        Friend Shared Function ConvertToMultipleLinesBySixtyCharacters(ByVal value As String) As String

            Dim numberLines As Integer
            Dim text As String = String.Empty
            Dim lineFeed As String = String.Empty

            ' Full 60-character pieces come first, then the remainder. Each piece gets a leading
            ' double quote but no closing one, and pieces are joined by new lines. Example: 130
            ' characters give pieces of 60, 60 and 10.
            numberLines = Math.Truncate(value.Length / 60)

            For index As Integer = 0 To numberLines - 1
                text &= lineFeed & """" & value.Substring(index * 60, 60)
                lineFeed = Environment.NewLine
            Next

            If (value.Length > (numberLines * 60)) Then
                text &= lineFeed & """" & value.Substring(numberLines * 60)
            End If

            Return text

        End Function

#End Region

#Region "ConvertByteToHexString"
        ''' <summary>
        ''' Converts the byte values to string value representation each byte in a string value.
        ''' </summary>
        ''' <param name="value">Represents the byte array.</param>
        ''' <param name="numberBytesByLine">Represents the number of bytes by line, when the value is zero this value is ignored.</param>
        ''' <returns>string value that represents the values</returns>
        ''' <remarks></remarks>
        Public Shared Function ConvertByteToHexString(ByVal value() As Byte, ByVal numberBytesByLine As Integer) As String

            Dim convertedValue As String = String.Empty
            Dim lineFeed As String = String.Empty

            For index As Integer = 0 To value.Length - 1
                ' numberBytesByLine must be greater than zero, since Mod by zero throws.
                If ((index Mod numberBytesByLine) = 0) Then
                    convertedValue &= lineFeed & Environment.NewLine
                End If

                convertedValue &= String.Format("{1}0x{0}", value(index).ToString("X2"), lineFeed)
                lineFeed = " "
            Next

            ' Removes the space that would start each new line. Example: {1, 2, 3} with 2 per line
            ' gives NewLine "0x01 0x02 " NewLine "0x03 " NewLine.
            Return (convertedValue & " " & Environment.NewLine).Replace(Environment.NewLine & " ", Environment.NewLine)
        End Function
#End Region

        ''' <summary>
        ''' Gets the first group of none decimal character of string
        ''' </summary>
        ''' <param name="value">The string that will explored</param>
        ''' <returns> 
        ''' Returns String.Empty if the all the string contains only number and decimal separator. Otherwise,
        ''' returns the first group of character that is not a decimal value or decimal separator
        ''' </returns>
        ''' <remarks></remarks>
        Public Shared Function GetStringPrefix(ByVal value As String) As String

            'remove the decimal separator of the str
            value = value.Replace(Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator, "")

            ' Scans from the end and returns everything up to the last non-digit, not just the
            ' leading group. "AB12" gives "AB" and "A1B2" gives "A1B". The decimal separator was
            ' already removed, so it is missing from the result too.
            For i As Integer = value.Length - 1 To 0 Step -1
                If (Not IsNumeric(value.Substring(i, 1))) Then
                    Return value.Substring(0, i + 1)
                End If
            Next

            Return String.Empty
        End Function


        ''' <summary>
        ''' Gets the first attribute of T type that is define to the member's value
        ''' </summary>
        ''' <typeparam name="T">Must be a Attribute and represent a specific type</typeparam>
        ''' <param name="value">Represents the enum member</param>
        ''' <returns>The Attribute of T type, nothing when no attribute is associate his value</returns>
        ''' <remarks></remarks>
        Public Shared Function GetEnumMemberAttribute(Of T As Attribute)(ByVal value As [Object]) As T
            ''Get the information of the specific property
            Dim fieldInfo As System.Reflection.FieldInfo = value.GetType().GetField(value.ToString())

            ''Defines if the property member is not defined in the current type enumeration 
            If (fieldInfo Is Nothing) Then
                ' Combined flag values and undefined numbers have no field named by ToString, so
                ' they end here.
                Return Nothing
            End If

            ''Get the all the instance of xmlAttribute associate with the value
            Dim atts() As Attribute = Attribute.GetCustomAttributes(fieldInfo, GetType(T))

            ''Gets the enumValue if the array of xmlAttribute is NOT Nothing and then if the length is greater than 1
            If atts IsNot Nothing AndAlso atts.Length > 0 Then
                Return TryCast(atts(0), T)
            Else
                Return Nothing
            End If
        End Function

#Region "Xml"

        Public Shared Function GetXmlWriter(ByVal builder As StringBuilder, ByVal coding As Encoding) As System.Xml.XmlWriter
            Dim settings As System.Xml.XmlWriterSettings = New System.Xml.XmlWriterSettings()

            settings.Indent = True
            settings.Encoding = coding

            Return System.Xml.XmlWriter.Create(builder, settings)
        End Function

        Public Shared Sub WriteXmlAttribute(ByVal writer As System.Xml.XmlWriter, ByVal name As String, ByVal value As String)
            ' Spaces are removed and only the first letter is lowercased: "Default Value" becomes
            ' "defaultValue" and "XMLName" becomes "xMLName".
            writer.WriteAttributeString(GetStandardAttributeKey(name.Replace(" ", "")), value)
        End Sub

        Public Shared Function ReadXmlAttribute(ByVal item As System.Xml.XmlElement, ByVal name As String, ByVal defaultvalue As String) As String
            ' Uses the same key form as WriteXmlAttribute. The lookup itself ignores case.
            Return GetAttributeValue(GetStandardAttributeKey(name.Replace(" ", "")), item, defaultvalue)
        End Function

        ''' <summary>
        ''' The name is used as given, without removing spaces, and is matched ignoring case. With
        ''' checkNull, an attribute with an empty value counts as absent.
        ''' </summary>
        Public Shared Function XmlAttributeExists(ByVal item As System.Xml.XmlElement, ByVal name As String, ByVal checkNull As Boolean) As Boolean
            Dim child As System.Xml.XmlNode = Nothing

            For Each child In item.Attributes
                If child.Name.ToLower = name.ToLower Then
                    If checkNull Then
                        Return Not String.IsNullOrEmpty(child.Value)
                    Else
                        Return True
                    End If
                End If
            Next

            Return False
        End Function

        Public Shared Function GetAttributeValue(ByVal attributeName As String, ByVal fromNode As System.Xml.XmlNode, ByVal defaultValue As Object) As String
            Dim attribute As System.Xml.XmlNode = Nothing

            ' The first attribute whose name matches ignoring case wins. defaultValue is used only
            ' when no name matches, not when the value is empty.
            For Each child As System.Xml.XmlNode In fromNode.Attributes
                If child.Name.ToLower = attributeName.ToLower Then
                    attribute = child
                    Exit For
                End If
            Next

            If attribute Is Nothing Then
                Return CStr(defaultValue)
            End If

            Return attribute.Value
        End Function

        Private Shared Function GetStandardAttributeKey(ByVal name As String) As String
            Select Case name.Length
                Case 0
                    Return name
                Case 1
                    Return name.ToLower
                Case Else
                    Return name.Substring(0, 1).ToLower & name.Substring(1)
            End Select
        End Function

#End Region

        ''' <summary>
        ''' Produces one byte per character, so the array length equals the string length. Null or
        ''' empty input returns Nothing. Asc uses the system ANSI code page, so characters above 127
        ''' can map to different bytes on different machines.
        ''' </summary>
        Public Shared Function ConvertStringToByteArray(ByVal value As String, nullChar As Char) As Byte()
            If String.IsNullOrEmpty(value) Then
                Return Nothing
            End If

            Dim tmp(value.Length - 1) As Byte
            Dim charValue As Char

            For index As Integer = 0 To value.Length - 1
                charValue = value.Substring(index, 1)
                tmp(index) = IIf(charValue.Equals(nullChar), 0, Asc(charValue))
            Next

            Return tmp
        End Function


        ''' <summary>
        ''' Left-pads odd-length hex with "0" and returns at least minLength bytes, zero-filled at
        ''' the end. Example: "ABC" with minLength 3 gives 0x0A 0xBC 0x00. Empty input returns
        ''' Nothing regardless of minLength.
        ''' </summary>
        Public Shared Function ConvertToArray(ByVal value As String, ByVal minLength As Integer) As Byte()
            Dim length As Integer = value.Length \ 2

            Select Case value.Length
                Case 0
                    Return Nothing
                Case 1
                    length = 1
                    value = "0" & value
                Case Else
                    If value.Length Mod 2 = 0 Then
                        length = value.Length \ 2
                    Else
                        length = (value.Length + 1) \ 2
                        value = "0" & value
                    End If
            End Select

            Dim result(Math.Max(length, minLength) - 1) As Byte

            For index = 0 To length - 1
                result(index) = CByte("&H" & value.Substring(index * 2, 2))
            Next

            Return result
        End Function


#Region "BufferSizeEncoding"
        ''' <summary>
        ''' Gets the length of a buffer according to the code argument.
        ''' </summary>
        ''' <param name="code">the value that represents the identifiaction code of the Buffer</param>
        ''' <returns>the length of the buffer</returns>
        ''' <remarks></remarks>
        Public Shared Function BufferSizeEncoding(ByVal code As Integer) As Integer
            ''Define the value of the buffer length 
            Select Case code
                ' Code 0, code 1 and any code outside 2 to 15 give 255. Example: code 7 gives 26 +
                ' 4 = 30, and code 12 gives 66 + 16 = 82.
                Case 0
                    Return 255
                Case 2, 3, 4
                    Return 18 + code
                Case 5
                    Return 24
                Case 6, 7, 8
                    Return 26 + (code - 6) * 4
                Case 9, 10
                    Return 42 + (code - 9) * 8
                Case 11, 12
                    Return 66 + (code - 11) * 16
                Case 13, 14
                    Return 114 + (code - 13) * 32
                Case 15
                    Return 210
                Case Else
                    Return 255
            End Select
        End Function


#End Region

#Region "BufferNumberEncoding"
        ''' <summary>
        ''' Gets the number of buffer according ot the code argument. 
        ''' </summary>
        ''' <param name="code">the value that represents the code identification of a buffer</param>
        ''' <returns>Gets an integer value representing the number of Buffer in the EEPROM.</returns>
        ''' <remarks></remarks>
        Public Shared Function BufferNumberEncoding(ByVal code As Integer) As Integer
            ''Defines the number of buffer
            Select Case code
                ' Code 0, code 1 and any code outside 2 to 15 give 0. Example: code 7 gives 7 + 4
                ' = 11, and code 12 gives 47 + 16 = 63.
                Case 0
                    Return 0
                Case 2, 3, 4
                    Return code - 1
                Case 5
                    Return 5
                Case 6, 7, 8
                    Return 7 + (code - 6) * 4
                Case 9, 10
                    Return 23 + (code - 9) * 8
                Case 11, 12
                    Return 47 + (code - 11) * 16
                Case 13, 14
                    Return 95 + (code - 13) * 32
                Case 15
                    Return 191
                Case Else
                    Return 0
            End Select
        End Function
#End Region

#Region "Format Of String"

        ''' <summary>
        ''' Complete the all places by the place Char during the length of the array
        ''' </summary>
        ''' <param name="length">represents the length of the returned array</param>
        ''' <param name="value">represents the string that will be set in the array</param>
        ''' <param name="place">char used to complete the array</param>
        ''' <returns>Array of string that represents all the length that the char can contains in single place</returns>
        ''' <remarks></remarks>
        Public Shared Function GetArrayWithDefault(ByVal length As Integer, ByVal value As String, ByVal place As Char) As String()
            Dim result(length - 1) As String
            Dim index As Integer
            ' Longer values are cut to length, and shorter ones are padded with place. Example:
            ' length 5, "ab" and "." give a, b, ., ., .
            For index = 0 To Math.Min(value.Length, length) - 1 'defines the length of the value 
                result(index) = value.Substring(index, 1)
            Next

            ''Defines the end of the value
            If (value.Length < length) Then
                For index = value.Length To length - 1
                    result(index) = place
                Next
            End If
            Return result
        End Function


        ''' <summary>
        ''' ConvertSIData pads its report labels to 28 columns with this, so a longer label would be
        ''' cut.
        ''' </summary>
        Public Shared Function GetStringWithFixedLength(ByVal length As Integer, ByVal value As String, ByVal place As Char) As String
            Return Join(GetArrayWithDefault(length, value, place), "")
        End Function

        ''' <summary>
        ''' Gets the value of string with the first character in upper case
        ''' </summary>
        ''' <param name="value">Represents the string value that will be edited</param>
        ''' <returns>the string value that the first of character is upper case</returns>
        ''' <remarks></remarks>
        Public Shared Function GetCapitalName(ByVal value As String) As String
            Select Case value.Length
                Case 0
                    Return String.Empty
                Case 1
                    Return value.ToUpper()
                Case Else
                    Return value.Substring(0, 1).ToUpper & value.Substring(1)
            End Select
        End Function

#End Region

        Public Shared Function GetNetworkVariableKey(ByVal value As NetworkVariable) As String
            If value.ProgrammaticName.Contains("_") Then
                Dim lastIndex As Integer = value.ProgrammaticName.LastIndexOf("_")

                ' Only the part after the last underscore is tested. "nviTemp_2" gives "nviTemp",
                ' while "nvi_Temp" and "nvi_" are returned unchanged.
                If IsNumeric(value.ProgrammaticName.Substring(lastIndex + 1)) Then
                    Return value.ProgrammaticName.Substring(0, lastIndex)
                End If
            End If

            Return value.ProgrammaticName
        End Function
    End Class
End Namespace
