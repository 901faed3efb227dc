' Holds a BACnet-style date whose year is stored as an offset from 1900 and whose month, day and
' weekday fields may each be the wildcard 255. It converts that date to and from the UI menu
' enums, a 4-byte binary buffer, XML attributes, display text and a JSON node. The property
' setters write the base class fields by name through Tool.Generic.SetField, so values read from
' bytes or XML land in the base object. The Is...Selected methods test one field each against a
' calendar day, and IsDaySelected requires all four to match.
Option Strict Off

Imports NLog
Imports System.Xml
Imports Braretix.Scheduler.UI.Enums
Imports Braretix.Scheduler.UI.Enums.Attributes
Imports Braretix.Scheduler.Utils

Namespace Model.Data

	''' <summary>
	''' The Enums.Type attribute names the three concrete subclasses of this abstract base.
	''' </summary>
	<Serializable(), Enums.Type(GetType(Bacnet.BacnetDateInfo), GetType(Lon.LonDateInfo), GetType(IP.BacnetIPDateInfo))> _
	Public MustInherit Class DateInfo
		Inherits Network.Data.Bacnet.DateInfo
		Implements IBinaryData

#Region " Declarations "

		''' <summary>
		''' 255 (&amp;HFF) means "any value" in every field and is also the fill byte for new
		''' buffers.
		''' </summary>
		Friend Shadows Const Any As Integer = &HFF

		''' <summary>
		''' A year is stored as its distance from 1900, so 2024 is held as 124.
		''' </summary>
		Friend Const EncodeYearOffSet As Integer = 1900

		''' <summary>
		''' The binary form is four consecutive bytes: year, month, day and weekday, at the offsets
		''' declared below.
		''' </summary>
		Friend Const BinaryArrayLength As Integer = 4

		Protected Shadows Const YearOffset As Integer = 0

		Protected Shadows Const MonthOffset As Integer = 1

		Protected Shadows Const DayOffset As Integer = 2

		Protected Shadows Const DayOfWeekOffset As Integer = 3

		''' <summary>
		''' Months run from 1 to 14, not 12; ToMonth maps anything above 14 to Any.
		''' </summary>
		Protected Shadows Const MonthMaxValue As Integer = 14

		Protected Shadows Const MonthMinValue As Integer = 1

		''' <summary>
		''' Days run from 1 to 34; IsOrdinalDaySelected reads 32 as the last day of the month, 33 as
		''' odd days and 34 as even days.
		''' </summary>
		Protected Shadows Const DayMaxValue As Integer = 34

		Protected Shadows Const DayMinValue As Integer = 1

		Protected Shadows Const DayOfWeekMaxValue As Integer = 7

		Protected Shadows Const DayOfWeekMinValue As Integer = 1

		''' <summary>
		''' Sunday is stored as 7, so weekdays run 1 to 7, while System.DayOfWeek uses 0 for Sunday;
		''' the Mod Sunday steps below make the two forms compare equal.
		''' </summary>
		Protected Shadows Const Sunday As Integer = DayOfWeekMaxValue

		Protected Property Logger As Logger = LogManager.GetLogger(LoggerNameProvider.Model)

		Private m_Offset As Integer

#End Region

#Region " Properties "

		Public ReadOnly Property Length() As Integer Implements IBinaryData.Length
			Get
				Return BinaryArrayLength
			End Get
		End Property

		Public Shadows Property Year() As Integer
			Get
				Return MyBase.Year
			End Get

			Set(ByVal Value As Integer)
				' Only an already offset year (0..255) is kept; a full year such as 2024, or a
				' negative value, becomes Any.
				Select Case Value
					Case 0 To 255
						Tool.Generic.SetField(Of Network.Data.Bacnet.DateInfo)("m_Year", Value, Me)

					Case Else
						Tool.Generic.SetField(Of Network.Data.Bacnet.DateInfo)("m_Year", CType(Any, Byte), Me)
				End Select
			End Set
		End Property

		Public Shadows Property Month() As Integer
			Get
				Return MyBase.Month
			End Get

			Set(ByVal Value As Integer)
				' No range check is made here; IsValidData and GetMonthBinaryValue enforce the
				' 1..14 range later.
				Tool.Generic.SetField(Of Network.Data.Bacnet.DateInfo)("m_Month", Value, Me)
			End Set
		End Property

		Public Shadows Property Day() As Integer
			Get
				Return MyBase.Day
			End Get

			Set(ByVal Value As Integer)
				Tool.Generic.SetField(Of Network.Data.Bacnet.DateInfo)("m_Day", Value, Me)
			End Set
		End Property

		Public Shadows Property DayOfWeek() As Integer
			Get
				Return CType(MyBase.DayOfWeek, Integer)
			End Get

			Set(ByVal Value As Integer)
				' The field is written only when the new value differs from the current one.
				If (CType(MyBase.DayOfWeek, Integer) <> Value) Then
					Tool.Generic.SetField(Of Network.Data.Bacnet.DateInfo)("m_DayOfWeek", Value, Me)
				End If
			End Set
		End Property

#End Region

#Region " Methods "

#Region " Constructors "

		Public Sub New(ByVal year As StaticYearMenu, ByVal month As StaticMonthMenu, ByVal day As StaticDayMenu, ByVal weekday As StaticWeekDayMenu)
			MyBase.New(DateInfo.ToYear(year), DateInfo.ToMonth(month), DateInfo.ToDay(day), DateInfo.ToWeekDay(weekday))
		End Sub

		Public Sub New(ByVal value As Date)
			' The weekday is set to Any rather than taken from the date, so 2024-03-15 becomes
			' year 124, month 3, day 15, weekday 255.
			MyBase.New(value.Year - EncodeYearOffSet, value.Month, value.Day, CType(Any, System.DayOfWeek))
		End Sub

		Public Sub New(ByVal value As Network.Data.Bacnet.DateInfo)
			MyBase.New(value.Year, value.Month, value.Day, value.DayOfWeek)
		End Sub

#End Region

#Region " Static Methods "

		' set the init value of control to year ,month, day, and day of week.
		Public Shared Function ToYear(ByVal value As StaticYearMenu) As Integer
			' The enum's numeric value is used directly as the year offset, with no range check.
			Return Convert.ToInt32(value)
		End Function

		Public Shared Function ToMonth(ByVal value As StaticMonthMenu) As Integer
			Dim iMonth As Integer = Convert.ToInt32(value)
			' IIf evaluates both branches and returns Object, which Option Strict Off converts
			' back to Integer; a menu value of 15 yields Any.
			Return IIf(iMonth > MonthMaxValue, Any, iMonth)
		End Function

		Public Shared Function ToDay(ByVal value As StaticDayMenu) As Integer
			Dim iDay As Integer = Convert.ToInt32(value)
			Return IIf(iDay > DayMaxValue, Any, iDay)
		End Function

		Public Shared Function ToWeekDay(ByVal value As StaticWeekDayMenu) As Integer
			Dim iDayOfWeek As Integer
			' The Sunday member maps to 7; any other member keeps its numeric value when it is 6
			' or less, so 3 stays 3 and 9 becomes Any.
			If value = StaticWeekDayMenu.Sunday Then
				iDayOfWeek = Sunday
			Else
				Dim index As Integer = Convert.ToInt32(value)
				iDayOfWeek = IIf(index > DayOfWeekMaxValue - 1, Any, index)
			End If
			Return iDayOfWeek
		End Function

		Public Shared Function ToYearEnum(ByVal value As Integer) As StaticYearMenu
			' Both offset years (0..255) and full years (1900..2155) are accepted; 0..255 is
			' tested first, so 2024 becomes 124 and 3000 becomes Any.
			Select Case value
				Case 0 To 255
					Return CType(value, StaticYearMenu)
				Case 1900 To 2155
					Return CType(value - EncodeYearOffSet, StaticYearMenu)
				Case Else
					Return StaticYearMenu.Any
			End Select
		End Function

		Public Shared Function ToMonthEnum(ByVal value As Integer) As StaticMonthMenu
			'month change to enum type
			Return CType(value, StaticMonthMenu)
		End Function

		Public Shared Function ToDayEnum(ByVal value As Integer) As StaticDayMenu
			'day value change to enum type
			Return CType(value, StaticDayMenu)
		End Function

		Public Shared Function ToWeekDayEnum(ByVal value As System.DayOfWeek) As StaticWeekDayMenu
			' A stored weekday of 7, the Sunday form used here, maps back to the Sunday menu item;
			' every other value is cast directly.
			If Convert.ToInt32(value) = DayOfWeekMaxValue Then
				'weekday sunday
				Return StaticWeekDayMenu.Sunday
			Else
				Return CType(Convert.ToInt32(value), StaticWeekDayMenu)
			End If
		End Function

		Public Shared Function GetYearBinaryValue(ByVal value As DateInfo) As Byte
			' The base year can lie outside 0..255 when it is set through a constructor; a 1850
			' date gives -50 and is encoded as Any.
			Select Case value.Year

				Case Is < 0
					Return Any

				Case 0 To 255
					Return CType(value.Year, Byte)

				Case 1900 To 2155
					Return CType(value.Year - EncodeYearOffSet, Byte)
			End Select

			Return Any
		End Function

		Public Shared Function GetMonthBinaryValue(ByVal value As DateInfo) As Byte
			Select Case value.Month
				Case MonthMinValue To MonthMaxValue
					Return CType(value.Month, Byte)
			End Select

			Return Any
		End Function

		Public Shared Function GetDayBinaryValue(ByVal value As DateInfo) As Byte
			Select Case value.Day
				Case DayMinValue To DayMaxValue
					Return CType(value.Day, Byte)
			End Select

			Return Any
		End Function

		Public Shared Function GetDayOfWeekBinaryValue(ByVal value As DateInfo) As Byte
			Select Case value.DayOfWeek
				' A weekday of 0 (System Sunday) is encoded as 7, so the binary form always uses
				' the 1..7 range or Any.
				Case 0
					Return DayOfWeekMaxValue
				Case DayOfWeekMinValue To DayOfWeekMaxValue
					Return CType(value.DayOfWeek, Byte)
				Case Else
					Return Any
			End Select
		End Function

#End Region

#Region " Binary "

		Public Function GetBuffer() As Byte() Implements IBinaryData.GetBuffer
			' The buffer is prefilled with Any, and WriteData then overwrites all four bytes.
			Dim buffer As Byte() = Tool.Array.GetArrayInitializedByValue(Of Byte)(Length, Any)

			WriteData(buffer, 0)

			Return buffer
		End Function

		Public Sub ReadData(ByVal value As Byte(), ByVal offset As Integer) Implements IBinaryData.ReadData
			' The caller must supply at least offset + 4 bytes, which is what IsArrayCompatible
			' tests; raw bytes go through the setters unnormalised, so a year byte of 124 stays
			' 124.
			Year = value(offset + YearOffset)

			Month = value(offset + MonthOffset)

			Day = value(offset + DayOffset)

			DayOfWeek = value(offset + DayOfWeekOffset)
		End Sub

		Public Sub WriteData(ByRef value As Byte(), ByVal offset As Integer) Implements IBinaryData.WriteData
			' Each field is normalised by its Get...BinaryValue function, so an out-of-range month
			' such as 20 is written as 255.
			value(YearOffset + offset) = GetYearBinaryValue(Me)

			value(MonthOffset + offset) = GetMonthBinaryValue(Me)

			value(DayOffset + offset) = GetDayBinaryValue(Me)

			value(DayOfWeekOffset + offset) = GetDayOfWeekBinaryValue(Me)
		End Sub

		Protected Function IsArrayCompatible(ByVal value As Byte(), ByVal offset As Integer) As Boolean
			' The array must hold four bytes starting at offset, for example at least 6 bytes for
			' offset 2.
			Return value IsNot Nothing _
						AndAlso value.Length >= Length + offset
		End Function

		Public Overridable Function IsValidData() As Boolean Implements IBinaryData.IsValidData
			' Only the month and day are validated; each must be in range or equal Any. The year
			' and weekday are not checked.
			Select Case Month
				Case MonthMinValue To MonthMaxValue, Any

				Case Else
					Return False
			End Select

			Select Case Day
				Case DayMinValue To DayMaxValue, Any

				Case Else
					Return False
			End Select

			Return True
		End Function

		''' <summary>
		''' IsEmpty relies on this, so a date counts as empty only when all four fields are
		''' wildcards.
		''' </summary>
		Public Function IsDateAny() As Boolean
			Return _
				Year.Equals(Any) AndAlso _
				Month.Equals(Any) AndAlso _
				Day.Equals(Any) AndAlso _
				DayOfWeek.Equals(Any)
		End Function

#End Region

#Region " Xml "

		Public Overloads Sub WriteXml(ByVal writer As XmlWriter, ByVal name As String) Implements IBinaryData.WriteXml
			writer.WriteStartElement(name)

			' The stored numbers are written as they are: the year as its offset and wildcards as
			' 255.
			Tool.Text.WriteXmlAttribute(writer, "y", CType(Me.Year, String))
			Tool.Text.WriteXmlAttribute(writer, "m", CType(Me.Month, String))
			Tool.Text.WriteXmlAttribute(writer, "d", CType(Me.Day, String))
			Tool.Text.WriteXmlAttribute(writer, "dw", CType(Me.DayOfWeek, String))

			writer.WriteEndElement()
		End Sub

		Public Overloads Sub ReadXml(ByVal root As XmlElement) Implements IBinaryData.ReadXml
			' An older layout is recognised by a child element named Year; that layout stores each
			' field in a Value attribute of its own child element.
			If root.SelectSingleNode("Year") IsNot Nothing Then
				'for read old application configuration compatible
				ReadOldFormatXml(root)
			Else
				Year = Convert.ToInt32(Tool.Text.ReadXmlAttribute(root, "y"))

				Month = Convert.ToInt32(Tool.Text.ReadXmlAttribute(root, "m"))

				Day = Convert.ToInt32(Tool.Text.ReadXmlAttribute(root, "d"))

				DayOfWeek = Convert.ToInt32(Tool.Text.ReadXmlAttribute(root, "dw"))
			End If
		End Sub

		Private Sub ReadOldFormatXml(ByVal root As XmlElement)
			Dim nodeChild As XmlElement
			nodeChild = CType(root.SelectSingleNode("Year"), XmlElement)
			Year = Convert.ToInt32(Tool.Text.ReadXmlAttribute(nodeChild, "Value"))

			nodeChild = CType(root.SelectSingleNode("Month"), XmlElement)
			Month = Convert.ToInt32(Tool.Text.ReadXmlAttribute(nodeChild, "Value"))

			nodeChild = CType(root.SelectSingleNode("Day"), XmlElement)
			Day = Convert.ToInt32(Tool.Text.ReadXmlAttribute(nodeChild, "Value"))

			nodeChild = CType(root.SelectSingleNode("DayOfWeek"), XmlElement)
			DayOfWeek = Convert.ToInt32(Tool.Text.ReadXmlAttribute(nodeChild, "Value"))
		End Sub
#End Region

		''' <summary>
		''' A date that is only partly known is printed through the format pattern, with wildcards
		''' shown as "Any" and the year shown as its offset plus 1900.
		''' </summary>
		Public Overrides Function ToString() As String
			Dim dateFormat As String = GetDateFormat()

			If Tool.Date.IsRealDate(Me) Then
				Return String.Format("{1}: {0} ", MyBase.ToSystemDate.ToString(dateFormat), TypeName(Me))
			Else
				' The d, M and y characters of the pattern become placeholders {0}, {1} and {2},
				' and ": {3}" appends the type name.
				dateFormat = ConvertDateFormatToPrint(dateFormat) & ": {3}"
				Return String.Format(dateFormat, _
								   IIf(Day = DateInfo.Any, "Any", Day), _
								   IIf(Month = DateInfo.Any, "Any", Month), _
								   IIf(Year = DateInfo.Any, "Any", Year + EncodeYearOffSet), _
								   TypeName(Me))
			End If
		End Function

		Public Overloads Shared Function ToString(ByVal day As StaticDayMenu, ByVal month As StaticMonthMenu, ByVal year As StaticYearMenu) As String
			'load format pattern
			Dim dateFormat As String = GetDateFormat()
			Return String.Format(ConvertDateFormatToPrint(dateFormat), GetDisplayName(day), GetDisplayName(month), GetDisplayName(year))
		End Function

		Private Shared Function GetDisplayName(ByVal index As [Enum]) As String
			Return Tool.[Enum].GetEnumAttributeProperty(Of ToolAttribute)(index, "DisplayName")
		End Function

		Private Shared Function GetDateFormat() As String
			'dateformat default value
			Dim dateFormat As String = "M/d/yyyy"

			' The pattern falls back to "M/d/yyyy" when DataManager.Instance is missing or its
			' DateFormat is empty.
			If DataManager.Instance IsNot Nothing AndAlso String.IsNullOrEmpty(DataManager.Instance.DateFormat) = False Then
				'load dateformat
				dateFormat = DataManager.Instance.DateFormat
			End If

			Return dateFormat
		End Function

		Private Shared Function ConvertDateFormatToPrint(ByVal value As String) As String
			Return Tool.Text.MultipleSingleReplace(value, {"d"c, "M"c, "y"c}, {"{0}", "{1}", "{2}"})
		End Function

		Public Function IsMonthSelected(ByVal monthNumber As Integer) As Boolean
			Return Tool.Date.IsMonthSelected(monthNumber, CType(Month, StaticMonthMenu))
		End Function

		Public Function IsYearSelected(ByVal yearNumber As Integer) As Boolean
			' The full year passed in is compared with the stored offset, so 2024 matches a stored
			' 124.
			If Year.Equals(Any) OrElse Year.Equals(yearNumber - DateInfo.EncodeYearOffSet) Then
				Return True
			Else
				Return False
			End If
		End Function

		Public Function IsOrdinalDaySelected(ByVal dayNumber As Integer, ByVal daysInMonth As Integer) As Boolean
			' With stored day 33, day numbers 1, 3, 5 and so on match; with 32, only the day equal
			' to daysInMonth matches.
			Select Case Day
				Case 32
					Return (dayNumber.Equals(daysInMonth))
				Case 34
					Return ((dayNumber Mod 2) = 0)
				Case 33
					Return ((dayNumber Mod 2) = 1)
				Case Any
					Return True
				Case Else
					Return (Day.Equals(dayNumber))
			End Select
		End Function

		Public Function IsWeekDaySelected(ByVal weekDayNumber As Integer) As Boolean
			' The number goes through ToWeekDay so that Sunday compares as 7, and numbers above 6
			' that are not Sunday turn into Any and so match only a stored Any.
			If DayOfWeek.Equals(Any) OrElse ToWeekDay(CType(weekDayNumber, StaticWeekDayMenu)).Equals(DayOfWeek) Then
				Return True
			Else
				Return False
			End If
		End Function

		Public Function IsDaySelected(ByVal value As Global.Infragistics.Win.UltraWinSchedule.Day) As Boolean
			' All four field tests must pass, and AndAlso stops at the first one that fails.
			Return IsOrdinalDaySelected(value.DayNumber, value.Month.DaysInMonth) _
				  AndAlso IsWeekDaySelected(CType(value.DayOfWeek.DayOfTheWeek, Integer)) _
				  AndAlso IsMonthSelected(value.Month.MonthNumber) _
				  AndAlso IsYearSelected(value.Month.Year.YearNumber)
		End Function

		Public Overridable Function GetDateStatus(ByVal day As Date) As Enums.ItemStats
			' Each stored number is converted to its enum form before Tool.Date.GetDateStat
			' decides the status.
			Return Tool.Date.GetDateStat(ToDayEnum(Me.Day), ToMonthEnum(Me.Month), ToYearEnum(Me.Year), day, ToWeekDayEnum(DayOfWeek))
		End Function

		Protected Overridable Function IsValidDay() As Boolean
			' The weekday is compared with the real date only when all four fields are concrete;
			' Mod 7 maps a stored 7 and System Sunday 0 both to 0.
			If DayOfWeek = Any Then
				Return True
			ElseIf Year <> Any AndAlso Month <> Any AndAlso Day <> Any AndAlso DayOfWeek <> Any Then
				Return (CType(ToSystemDate.DayOfWeek, Integer) Mod Sunday).Equals(DayOfWeek Mod Sunday)
			Else
				Return True
			End If
		End Function

		Public Overridable Sub CheckError()
			If Tool.Date.IsValidDate(CType(Day, StaticDayMenu), CType(Month, StaticMonthMenu), CType(Year, StaticYearMenu), CType(DayOfWeek, StaticWeekDayMenu)) = False Then
				' The exception message embeds ToString, so it shows "Any" for wildcard fields.
				Throw New ScheduleException(String.Format("The invalid date ({0}) error", ToString))
			End If
		End Sub

		Public Function IsEmpty() As Boolean Implements IBinaryData.IsEmpty
			Return IsDateAny()
		End Function

		Public Shared Function GetDeviceFormatDateText(ByVal value As Network.Data.Bacnet.DateInfo) As String
			' Wildcards print as "***"; year 124, month 3, day 5, weekday 5 give "2024-03-05-Fri",
			' and a weekday of 7 becomes 0 and prints "Sun".
			Dim stYear As String = If(value.Year = Any, "***", (value.Year + EncodeYearOffSet).ToString())
			Dim stMonth As String = If(value.Month = Any, "***", value.Month.ToString("00"))
			Dim stDay As String = If(value.Day = Any, "***", value.Day.ToString("00"))

			Dim stDayOfWeek As String = If(value.DayOfWeek = CType(Any, System.DayOfWeek), "***", CType(CInt(value.DayOfWeek) Mod Sunday, System.DayOfWeek).ToString().Substring(0, 3))

			Return $"{stYear}-{stMonth}-{stDay}-{stDayOfWeek}"
		End Function

		Public Shared Sub WriteDeviceFormatDateJsonNode(parentNode As Newtonsoft.Json.Linq.JObject, dateInfo As Network.Data.Bacnet.DateInfo, dateName As String)
			' The four fields are nested under a new property named dateName, rather than being
			' added to parentNode directly.
			Dim dateNode = New Newtonsoft.Json.Linq.JObject()
			Dim nodeDate = New Newtonsoft.Json.Linq.JProperty(dateName, dateNode)
			WriteDeviceFormatDateJsonNode(dateNode, dateInfo)
			parentNode.Add(nodeDate)
		End Sub

		Public Shared Sub WriteDeviceFormatDateJsonNode(parentNode As Newtonsoft.Json.Linq.JObject, dateInfo As Network.Data.Bacnet.DateInfo)
			' A wildcard field is written as a JSON null instead of 255.
			If dateInfo.Day = Any Then
				parentNode.Add(New Newtonsoft.Json.Linq.JProperty("day-of-month", Nothing))
			Else
				parentNode.Add(New Newtonsoft.Json.Linq.JProperty("day-of-month", dateInfo.Day))
			End If

			If dateInfo.Month = Any Then
				parentNode.Add(New Newtonsoft.Json.Linq.JProperty("month", Nothing))
			Else
				parentNode.Add(New Newtonsoft.Json.Linq.JProperty("month", dateInfo.Month))
			End If

			If dateInfo.Year = Any Then
				parentNode.Add(New Newtonsoft.Json.Linq.JProperty("year", Nothing))
			Else
				parentNode.Add(New Newtonsoft.Json.Linq.JProperty("year", dateInfo.Year + EncodeYearOffSet))
			End If

			If dateInfo.DayOfWeek = CType(Any, System.DayOfWeek) Then
				parentNode.Add(New Newtonsoft.Json.Linq.JProperty("day-of-week", Nothing))
			Else
				' A weekday of 0 is written as BACnet day-of-week 7; any other value is passed
				' through as the base DayOfWeek value.
				parentNode.Add(New Newtonsoft.Json.Linq.JProperty("day-of-week", If(CInt(dateInfo.DayOfWeek) = 0, CObj(CType(7, Network.Data.Bacnet.BacnetDayOfWeek)), CObj(dateInfo.DayOfWeek))))
			End If

		End Sub
#End Region

	End Class

End Namespace
