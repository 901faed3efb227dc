' Models a date range as two DateInfo values and converts it between an 8-byte device buffer, XML
' and JSON. The start date fills the first 4 bytes and the end date the next 4, and ReadData,
' WriteData and GetBuffer all use that fixed layout. Validation, status and error checks all go
' through Tool.Date.IsDateRangeValid. IsValidData also accepts a range whose ends are both
' wildcards and rejects a range whose ends fall on the same day. A date field of 255 acts as a
' wildcard, both in the weekday calculation and in the per-field range tests.
Imports Braretix.Scheduler.Tool
Imports Braretix.Scheduler.UI
Imports Braretix.Network.Data.Bacnet
Imports NLog
Imports Braretix.Scheduler.Utils

Namespace Model.Data
	''' <summary>
	''' Each DateRange binary encoding consists of the octet-aligned byte sequence corresponding to a "StartDate" field that
	''' represents the date at the start of the BACnetDateRange, followed by the octet-aligned byte sequence corresponding to an
	''' "EndDate" field that represents the date at the end of the BACnetDateRange.
	''' </summary>
	<Enums.Type(GetType(Bacnet.BacnetDateRange), GetType(Lon.LonDateRange), New Type() {GetType(IP.BacnetIPDateRange)})> _
	Public MustInherit Class DateRange
        Inherits Braretix.Network.Data.Bacnet.DateRange
        Implements IBinaryData

        Private m_Offset As Integer
        ''' <summary>
        ''' Two 4-byte dates; Length, GetBuffer and IsArrayCompatible all derive from this 8.
        ''' </summary>
        Friend Const BinaryArrayLength As Integer = 4 * 2

        Public ReadOnly Property Length() As Integer Implements IBinaryData.Length
            Get
                Return BinaryArrayLength
            End Get
        End Property


        Protected Property Logger() As Logger = LogManager.GetLogger(LoggerNameProvider.Model)

        Public Shadows Property StartDate() As DateInfo
            Get
                Return MyBase.StartDate
            End Get
            Set(value As DateInfo)
                MyBase.StartDate = value
            End Set
            
        End Property

        Public Shadows Property EndDate() As DateInfo
            Get
                Return MyBase.EndDate
            End Get
            Set(value As DateInfo)
                MyBase.EndDate = value
            End Set
        End Property

        ''' <summary>
        ''' Initializes a new instance of the <see cref="DateRange" /> class, which
        ''' represents a constructed TYPE consisting of component fields specifying a "StartDate" and an "EndDate".
        ''' </summary>
        '''<remarks>The range includes the specified dates.</remarks> 
        Public Sub New(ByVal startdate As DateInfo, ByVal enddate As DateInfo)
            Me.StartDate = startdate
            Me.EndDate = enddate
        End Sub

        ' Gets the byte array buffer for the "Standard Device Format".
        Public Function GetBuffer() As Byte() Implements IBinaryData.GetBuffer
            ' The buffer is prefilled with 255 so that any byte the two dates leave unwritten
            ' keeps that value.
            Dim arr As Byte() = Array.GetArrayInitializedByValue(Of Byte)(Length, 255)
            WriteData(arr, 0)
            Return arr
        End Function

		''' <summary>
		''' StartDate and EndDate must already be set, because this reads into the existing objects
		''' instead of creating new ones; the end date is read 4 bytes after the start.
		''' </summary>
		Public Sub ReadData(ByVal value() As Byte, ByVal offset As Integer) Implements IBinaryData.ReadData
			StartDate.ReadData(value, offset)
			EndDate.ReadData(value, offset + 4)
		End Sub

		''' <summary>
		''' Mirrors ReadData: the start goes at offset and the end at offset + 4, so the caller must
		''' supply at least offset + 8 bytes.
		''' </summary>
		Public Sub WriteData(ByRef value() As Byte, ByVal offset As Integer) Implements IBinaryData.WriteData
			StartDate.WriteData(value, offset)
			EndDate.WriteData(value, offset + 4)
		End Sub

		''' <summary>
		''' True only when the array exists and has room for all 8 bytes after the offset; for
		''' example, offset 4 needs at least 12 bytes.
		''' </summary>
		Protected Function IsArrayCompatible(ByVal value() As Byte, ByVal offset As Integer) As Boolean
			Return (value Is Nothing = False AndAlso (value.Length >= Length + offset))
		End Function

		Public Overridable Function IsValidData() As Boolean Implements IBinaryData.IsValidData

            Try
                ' Lets a subclass adjust derived fields before the checks below read them.
                UpdateInvisibleElement()
                ' A range that is open at both ends is accepted before the stricter comparison
                ' runs.
                If StartDate.IsDateAny AndAlso EndDate.IsDateAny Then
                    Return True
                End If
                ' Otherwise the range must pass IsDateRangeValid and its two ends must fall on
                ' different days, so a one-day range is reported invalid here, whereas CheckError
                ' applies only IsDateRangeValid.
                Return (Tool.Date.IsDateRangeValid(StartDate, EndDate, False) AndAlso Not (Tool.Date.IsSameDay(StartDate, EndDate)))
            Catch ex As Exception
                ' Any exception from the hook or from the date helpers is logged at debug level
                ' and reported as invalid, not propagated.
                Logger.Debug(String.Format("Error found while checking whether the date range is valid."), ex)
                Return False
            End Try

		End Function

		Public Sub WriteXml(ByVal writer As System.Xml.XmlWriter, ByVal name As String) Implements IBinaryData.WriteXml
            writer.WriteStartElement(name)

            StartDate.WriteXml(writer, "StartDate")
            EndDate.WriteXml(writer, "EndDate")

            writer.WriteEndElement()
        End Sub

		Public Sub ReadXml(ByVal root As System.Xml.XmlElement) Implements IBinaryData.ReadXml
			' New all-wildcard DateInfo objects are created before reading, so values from the
			' previous range do not carry into the result.
			Me.StartDate = DataManager.Instance.GetObjectInstance(Of DateInfo)(UI.Enums.StaticYearMenu.Any, UI.Enums.StaticMonthMenu.Any, UI.Enums.StaticDayMenu.Any, UI.Enums.StaticWeekDayMenu.Any)
			Me.StartDate.ReadXml(root.SelectSingleNode("StartDate"))

			Me.EndDate = DataManager.Instance.GetObjectInstance(Of DateInfo)(UI.Enums.StaticYearMenu.Any, UI.Enums.StaticMonthMenu.Any, UI.Enums.StaticDayMenu.Any, UI.Enums.StaticWeekDayMenu.Any)
			Me.EndDate.ReadXml(root.SelectSingleNode("EndDate"))

		End Sub

		Protected Sub UpdateDayOfWeek(ByVal value As DateInfo)
			' Recomputes the stored weekday from the date fields; it becomes 255 when any field is
			' a wildcard.
			value.DayOfWeek = CType(DateRange.GetDayOfWeek(value.Year, value.Month, value.Day), Integer)
		End Sub

		Protected Shared Function GetDayOfWeek(ByVal year As Integer, ByVal month As Integer, ByVal day As Integer) As Object
			Dim d As Object
			If day = 255 OrElse month = 255 OrElse year = 255 Then
				d = 255
			Else
				' A year below 255 is read as an offset from 1900, so a stored 124 becomes 2024;
				' larger values are used as full years. A month or day out of range makes the Date
				' constructor throw.
				Dim dayy As Integer = year + (If((year < System.Byte.MaxValue), 1900, 0))

				Dim x As New Date(dayy, month, day)
				' The result is the System.DayOfWeek value, with Sunday = 0, boxed as Object like
				' the 255 branch.
				d = x.DayOfWeek
			End If
			Return d
		End Function

		''' <summary>
		''' Empty hook called at the start of IsValidData for subclasses to override.
		''' </summary>
		Protected Overridable Sub UpdateInvisibleElement()
		End Sub

		Public Overrides Function ToString() As String

			Return String.Format("{2}: {0} to {1} ", StartDate.ToString(), EndDate.ToString(), TypeName(Me))
		End Function

		''' <summary>
		''' Delegates to Tool.Date.IsDaySelected, passing each date field cast to its matching menu
		''' enum.
		''' </summary>
		Public Overridable Function IsDaySelected(ByVal value As Infragistics.Win.UltraWinSchedule.Day) As Boolean
			Return Braretix.Scheduler.Tool.Date.IsDaySelected(value, CType(StartDate.Day, UI.Enums.StaticDayMenu), CType(StartDate.Month, UI.Enums.StaticMonthMenu), CType(StartDate.Year, UI.Enums.StaticYearMenu), CType(EndDate.Day, UI.Enums.StaticDayMenu), _
				CType(EndDate.Month, UI.Enums.StaticMonthMenu), CType(EndDate.Year, UI.Enums.StaticYearMenu), False)
		End Function

		Private Function IsDayInRangeYear(ByVal value As Infragistics.Win.UltraWinSchedule.Day) As Boolean
			' Stored years are compared as offsets from 1900 against the calendar day's year, and
			' 255 leaves that side open; for example, start 120 and end 125 match days from 2020
			' through 2025.
			If StartDate.Year = 255 OrElse (StartDate.Year + 1900 <= value.Month.Year.YearNumber) Then
				If EndDate.Year = 255 OrElse (EndDate.Year + 1900 >= value.Month.Year.YearNumber) Then
					Return True
				End If
			End If
			Return False
		End Function

		Private Function IsDayInRangeMonth(ByVal value As Infragistics.Win.UltraWinSchedule.Day) As Boolean
			' The month is tested on its own, without the year, so start 3 and end 5 match March
			' to May in any year.
			If StartDate.Month = 255 OrElse (StartDate.Month <= value.Month.MonthNumber) Then
				If EndDate.Month = 255 OrElse (EndDate.Month >= value.Month.MonthNumber) Then
					Return True
				End If
			End If
			Return False
		End Function

		Private Function IsDayInRangeDay(ByVal value As Infragistics.Win.UltraWinSchedule.Day) As Boolean
			' Applies the same open-ended test to the day of the month.
			If StartDate.Day = 255 OrElse (StartDate.Day <= value.DayNumber) Then
				If EndDate.Day = 255 OrElse (EndDate.Day >= value.DayNumber) Then
					Return True
				End If
			End If
			Return False
		End Function

		Public Overridable Function GetDateStatus(day As Date) As Enums.ItemStats
			' An invalid range is reported before the end date is consulted.
			If Not Tool.Date.IsDateRangeValid(StartDate, EndDate, False) Then
				Return Enums.ItemStats.DateInvalid
			End If

			' For a valid range only the end date decides: the result is DateExpired if EndDate
			' reports it for the given day, otherwise DateInactivate. IIf returns Object, hence
			' the cast.
			Return CType(IIf(EndDate.GetDateStatus(day) = Enums.ItemStats.DateExpired, Enums.ItemStats.DateExpired, Enums.ItemStats.DateInactivate), Integer)
		End Function

		Public Overridable Sub CheckError()
			' Throws with the range's text so the caller can report which range failed.
			If (Not Braretix.Scheduler.Tool.Date.IsDateRangeValid(StartDate, EndDate, False)) Then
				Throw New ScheduleException(String.Format("The invalid date range ({0}) error", Me.ToString()))
			End If
		End Sub

		Public Function IsEmpty() As Boolean Implements IBinaryData.IsEmpty
			' The range counts as empty when either end is missing or when both ends are
			' wildcards.
			Return StartDate Is Nothing OrElse EndDate Is Nothing OrElse (StartDate.IsDateAny AndAlso EndDate.IsDateAny)
        End Function

        Public Shared Sub WriteDeviceFormatDateRangeXmlNode(ByVal value As Braretix.Network.Data.Bacnet.DateRange, ByVal parentNode As System.Xml.XmlElement, ByVal name As String)
            Dim DateRangeNode As System.Xml.XmlElement
            ' Writes each date's device-format text as StartDate and EndDate children of a new
            ' element named by the caller.
            DateRangeNode = Tool.Text.AddXmlNode(parentNode, name, Nothing)
            Tool.Text.AddXmlNode(DateRangeNode, "StartDate", DateInfo.GetDeviceFormatDateText(value.StartDate))
            Tool.Text.AddXmlNode(DateRangeNode, "EndDate", DateInfo.GetDeviceFormatDateText(value.EndDate))

        End Sub

        Public Shared Sub WriteDeviceFormatDateRangeJsonNode(ByVal parentNode As Newtonsoft.Json.Linq.JObject, ByVal value As Braretix.Network.Data.Bacnet.DateRange)
            ' Adds start-date and end-date entries directly to the given object without nesting
            ' them under a new one.
            DateInfo.WriteDeviceFormatDateJsonNode(parentNode, value.StartDate, "start-date")
            DateInfo.WriteDeviceFormatDateJsonNode(parentNode, value.EndDate, "end-date")
        End Sub

    End Class
End Namespace
