' Shared helpers for the scheduler: text casing and article choice, file open/save dialogs, XML
' attribute and element writing, splitting a name into a text prefix and a trailing number,
' renaming enum editor items, CRC32 hashing and comparison, and copying numeric values to XML
' under both a Lon and a Bacnet attribute. Attribute names always pass through
' GetStandardAttributeKey, so the Lon/Bacnet constants are written with a lowercase first letter.
' The class holds no state.
Imports System.IO
Imports System.Text
Imports System.Xml
Imports Infragistics.Win.UltraWinToolbars
Imports Braretix.Scheduler.UI
Imports Braretix.Scheduler.Info
Imports Infragistics.Win
Imports Braretix.Shared.Xml.XmlTools

Namespace Tool
	''' <summary>
	'''  commun text action
	''' </summary>
	Friend NotInheritable Class Text
		Public Shared Function GetTextChangeFirstLetterCase(value As String, isCapital As Boolean) As String

			' Null and empty input both return an empty string, so Substring below always has at
			' least one character.
			If String.IsNullOrEmpty(value) Then Return String.Empty

			Dim firstLetter As String = value.Substring(0, 1)
			If isCapital Then
				Return (firstLetter.ToUpper + value.Substring(1))
			Else
				Return (firstLetter.ToLower + value.Substring(1))
			End If

		End Function

		Public Shared Function GetArticle(value As String) As String

			' Only the first letter is checked, so "hour" gives "a" and "user" gives "an". An
			' empty or null value throws here.
			Dim firstLetter As String = value.Substring(0, 1).ToLower

			If (firstLetter = "i" OrElse firstLetter = "o" OrElse firstLetter = "a" OrElse firstLetter = "e" OrElse firstLetter = "u") Then
				Return "an"
			Else
				Return "a"
			End If

		End Function

		Public Shared Function OpenDataFile(defaultName As String, defaultDir As String, extension As String) As String

			Using openDialog = New System.Windows.Forms.OpenFileDialog()

				openDialog.CheckFileExists = True
				openDialog.DefaultExt = extension
				' For extension "xml" the filter reads "xml Files (*.xml)|*.xml". An empty string
				' is returned when the dialog is cancelled.
				openDialog.Filter = String.Format("{0} Files (*.{0})|*.{0}", extension)

				openDialog.FileName = defaultName
				openDialog.InitialDirectory = defaultDir

				If openDialog.ShowDialog() = DialogResult.OK Then
					Return openDialog.FileName
				End If
			End Using

			Return String.Empty

		End Function

		Public Shared Function SaveDataFile(defaultName As String, defaultDir As String, extension As String) As String

			Using saveDialog = New System.Windows.Forms.SaveFileDialog()
				saveDialog.CheckFileExists = False
				saveDialog.OverwritePrompt = True
				saveDialog.DefaultExt = extension
				saveDialog.Filter = String.Format("{0} Files (*.{0})|*.{0}", extension)
				saveDialog.FileName = defaultName
				saveDialog.InitialDirectory = defaultDir
				If saveDialog.ShowDialog() = DialogResult.OK Then
					Return saveDialog.FileName
				End If
			End Using

			' Callers detect a cancelled dialog by this empty result.
			Return String.Empty

		End Function

		Public Shared Sub WriteXmlAttribute(writer As XmlWriter, name As String, value As String)
			writer.WriteAttributeString(GetStandardAttributeKey(name), value)
		End Sub

		Public Shared Function ReadXmlAttribute(node As XmlElement, name As String, ParamArray value() As String) As String
			' Only the first extra value is passed on to GetAttributeValue; any further values are
			' ignored.
			If value Is Nothing OrElse value.Length = 0 Then
				Return GetAttributeValue(name, node)
			Else
				Return GetAttributeValue(name, node, value(0))
			End If
		End Function

		Private Shared Function GetStandardAttributeKey(name As String) As String

			' Lowercases only the first character, so "LonNumeric" becomes "lonNumeric" and an
			' empty name stays empty.
			Select Case name.Length
				Case 0
					Return name
				Case 1
					Return name.ToLower
				Case Else
					Return (name.Substring(0, 1).ToLower + name.Substring(1))
			End Select

		End Function


		Public Const Crc32Length As Integer = 4
		Public Const LonNumeric As String = "LonNumeric"
		Public Const BacnetNumeric As String = "BacnetNumeric"


		Public Shared Function GetNameAndIndex(name As String) As Generic.Couple(Of String, Long)

			Dim tmp As New Generic.Couple(Of String, Long)(String.Empty, 0)

			' Empty and purely numeric names both get the prefix "K"; a numeric name also keeps
			' its value, truncated to a Long.
			If String.IsNullOrEmpty(name) Then
				tmp.ItemA = "K"
			ElseIf IsNumeric(name) Then
				tmp.ItemA = "K"
				tmp.ItemB = CLng(Convert.ToSingle(name))
			ElseIf (name Like "*#") Then
				Dim index As Integer = name.Length - 1
				While IsNumeric(name.Substring(index))
					index -= 1
				End While
				tmp.ItemA = name.Substring(0, index + 1)
				tmp.ItemB = CLng(System.Convert.ToDouble(name.Substring(index + 1)))
			Else
				tmp.ItemA = name
			End If

			Return tmp

		End Function


		Public Shared Sub ResetDisplayNames(list As EnumEditorList)
			For Each enumValue As EnumEditorItem In list
				enumValue.DisplayName = enumValue.Name.Trim
			Next
		End Sub

		Public Shared Sub ResetNamesAndIndex(list As EnumEditorList)

			Dim currentIndex As Integer = 1
			Dim processed As New List(Of Integer)

			For Each enumValue As EnumEditorItem In list
				' Only the first item for each NumericValue is renamed and indexed; later items
				' sharing that value keep their old Name and Index. Numbering starts at "Item1".
				If processed.Contains(enumValue.NumericValue) = False Then
					processed.Add(enumValue.NumericValue)
					enumValue.Name = "Item" & currentIndex
					enumValue.Index = enumValue.NumericValue
					currentIndex += 1
				End If
			Next
		End Sub


		''' <summary>
		''' return if value is null or empty
		''' </summary>
		Public Shared Function IsValueNull(value As Object) As Boolean

			Return (value Is Nothing OrElse String.IsNullOrEmpty(CStr(value)))

		End Function

		Public Shared Function GetCrc32(buffer() As Byte, offset As Integer, length As Integer) As Byte()

			Using hash As New Braretix.Shared.Encryption.CRC32

				Return hash.ComputeHash(buffer, offset, length)

			End Using

		End Function

		Public Shared Function GetCrc32(buffer() As Byte) As Byte()

			Using hash As New Braretix.Shared.Encryption.CRC32

				Return hash.ComputeHash(buffer)

			End Using

		End Function

		Public Shared Function Identic(crc1 As Byte(), crc2 As Byte()) As Boolean

			' The arrays match when their hyphenated hex strings are identical, which requires
			' equal length and equal bytes.
			Return (String.Compare(BitConverter.ToString(crc1), BitConverter.ToString(crc2)) = 0)

		End Function

		Public Shared Function PrintDifferenceByBlock(crc1 As Byte(), crc2 As Byte(), blockLength As Integer) As String

			Dim buffer As String = String.Empty

			' Loops over crc1's length, so crc2 must be at least as long.
			For index As Integer = 0 To crc1.Length - 1

				If crc1(index) <> crc2(index) Then

					' With blockLength 4, bytes 10 and 12 differing at index 6 give the line
					' "1(6): 10 - 12". Trimming afterwards removes the trailing newline.
					buffer += String.Format("{0}({4}): {1} - {2}{3}", index \ blockLength, crc1(index), crc2(index), Environment.NewLine, index)

				End If

			Next

			Return buffer.Trim(Environment.NewLine.ToCharArray())

		End Function

		Public Shared Function SingleReplace(value As String, target As Char, replaced As String) As String

			' Runs of the target are collapsed to one before replacing. For example, "a__b" with
			' '_' and "-" gives "a_b" and then "a-b".
			Do While value.Contains(target & target)
				value = value.Replace(target & target, target)
			Loop
			Return value.Replace(target, replaced)

		End Function

		Public Shared Function MultipleSingleReplace(value As String, target() As Char, replaced() As String) As String

			' target and replaced are paired by position, so replaced needs at least as many
			' entries as target. Each pair is applied to the result of the previous one.
			For index As Integer = 0 To target.Length - 1
				value = SingleReplace(value, target(index), replaced(index))
			Next

			Return value

		End Function


		Public Shared Function GetXmlWriter(builder As StringBuilder) As XmlWriter

			' The builder holds the full text only once the writer is flushed or closed.
			Return XmlWriter.Create(builder, New XmlWriterSettings With {.Indent = True})

		End Function


		Public Shared Function IsValidName(value() As Byte) As Boolean

			Dim name As String = String.Empty
			For Each code As Byte In value
				' Byte 255 is skipped, 0 ends the scan, and 32–254 each add to the name. Any other
				' byte rejects the whole value. The result is true when at least one byte between
				' 32 and 254 comes before a 0.
				Select Case code
					Case 255
					Case 0
						Exit For
					Case 32 To 255
						name &= CStr(code)
					Case Else
						Return False
				End Select
			Next
			Return (Not String.IsNullOrEmpty(name))

		End Function

		''' <summary>
		''' save numeric value from bacnet request
		''' </summary>
		Public Shared Sub WriteNumericValueFromBacnet(writer As XmlWriter, value As Object)
			If RunTime.IsNumericValue(value) Then
				' An Occupancy value is stored one lower for Lon, so Bacnet 2 is written as
				' lonNumeric 1 and bacnetNumeric 2. This is the inverse of the shift in
				' WriteNumericValueFromLon.
				If value.GetType().Name.Equals("Occupancy") Then
					WriteXmlAttribute(writer, Text.LonNumeric, CStr(Convert.ToSingle(CStr(value)) - 1))
					WriteXmlAttribute(writer, Text.BacnetNumeric, CStr(Convert.ToSingle(CStr(value))))
				ElseIf TypeOf value Is Boolean Then
					' Booleans are written as 1 or 0 under both attributes.
					WriteXmlAttribute(writer, Text.LonNumeric, CStr(IIf(CBool(value), 1, 0)))
					WriteXmlAttribute(writer, Text.BacnetNumeric, CStr(IIf(CBool(value), 1, 0)))
				Else
					WriteXmlAttribute(writer, Text.LonNumeric, CStr(Convert.ToSingle(CStr(value))))
					WriteXmlAttribute(writer, Text.BacnetNumeric, CStr(Convert.ToSingle(CStr(value))))
				End If
			End If
		End Sub


		''' <summary>
		''' save numeric value from lon request
		''' </summary>
		Public Shared Sub WriteNumericValueFromLon(writer As XmlWriter, value As Object)
			If RunTime.IsNumericValue(value) Then
				' Lon Occupancy is shifted up by one for Bacnet, so Lon 1 becomes bacnetNumeric 2.
				If value.GetType().Name.Equals("Occupancy") Then
					WriteXmlAttribute(writer, Text.LonNumeric, CStr(Convert.ToSingle(CStr(value))))
					WriteXmlAttribute(writer, Text.BacnetNumeric, CStr(1 + Convert.ToSingle(CStr(value))))
				ElseIf TypeOf value Is Boolean Then
					WriteXmlAttribute(writer, Text.LonNumeric, CStr(IIf(CBool(value), 1, 0)))
					WriteXmlAttribute(writer, Text.BacnetNumeric, CStr(IIf(CBool(value), 1, 0)))
				Else
					WriteXmlAttribute(writer, Text.LonNumeric, CStr(Convert.ToSingle(CStr(value))))
					WriteXmlAttribute(writer, Text.BacnetNumeric, CStr(Convert.ToSingle(CStr(value))))
				End If
			End If
		End Sub

		''' <summary>
		''' add node in xmlnode
		''' </summary>
		Public Shared Function AddXmlNode(parentnode As XmlElement, name As String, value As String) As XmlElement
			' The element is created through the parent's owner document, so it can be appended to
			' that parent. A Nothing value leaves the element empty.
			Dim item As XmlElement = parentnode.OwnerDocument.CreateElement(name)
			If (Not value Is Nothing) Then
				item.InnerText = value.ToString
			End If
			parentnode.AppendChild(item)
			Return item
		End Function
	End Class
End Namespace
