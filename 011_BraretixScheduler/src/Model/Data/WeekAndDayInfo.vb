' Holds a recurring date pattern of month, week of month and weekday, where 255 means any, and
' converts between these bytes and the StaticMonthMenu, StaticWeekMenu and StaticWeekDayMenu
' enums. The pattern serializes as three bytes, as nested Month/Week/DayOfWeek XML elements and as
' JSON properties that use null for any. IsDaySelected combines the weekday, week and month tests
' to decide whether an Infragistics schedule Day matches the pattern. Stored values are not
' range-checked on set, binary read or XML load; only the To*Enum conversions fall back to Any for
' unknown bytes.
Imports Infragistics.Win.UltraWinSchedule
Imports Braretix.Scheduler.Tool
Imports System.Xml
Imports NLog
Imports Braretix.Scheduler.Model.Enums
Imports Braretix.Scheduler.UI.Enums
Imports Braretix.Scheduler.Utils
Imports Newtonsoft.Json.Linq

Namespace Model.Data

    <Serializable()> _
    <Type(GetType(Bacnet.BacnetWeekAndDayInfo), GetType(Lon.LonWeekAndDayInfo), GetType(IP.BacnetIPWeekAndDayInfo))> _
    Public MustInherit Class WeekAndDayInfo

        Implements IBinaryData

        Private m_Month As Integer

        Private m_Week As Integer

        Private m_DayOfWeek As Integer

        Protected Property Logger As NLog.Logger

        Friend Const BinaryArrayLength As Integer = 3

        ''' <summary>
        ''' Month codes above 12 are accepted by ToMonthEnum, whose range is 1 to 14. Sunday is
        ''' stored as 7, and LastWeek (6) selects the final seven days of a month in IsWeekSelected.
        ''' </summary>
        Public Const OddMonths As Integer = &HD
        Public Const EvenMonths As Integer = &HE
        Public Const Sunday As Integer = &H7
        ''' <summary>
        ''' Wildcard byte for any field; IsEmpty requires all three fields to hold it.
        ''' </summary>
        Public Shared ReadOnly [Any] As Integer = &HFF
        Public Const LastWeek As Integer = &H6

        ''' <summary>
        ''' Byte positions within the three-byte block. WriteData uses the matching literals 0, 1
        ''' and 2 rather than these constants.
        ''' </summary>
        Friend Const MonthOffset As Integer = &H0
        Friend Const WeekOffset As Integer = &H1
        Friend Const WeekDayOffset As Integer = &H2
        Dim m_Offset As Integer

        Public ReadOnly Property Length As Integer Implements IBinaryData.Length
            Get
                Return BinaryArrayLength
            End Get
        End Property

        Public Property Month As Integer
            Get
                Return m_Month
            End Get
            Set(ByVal value As Integer)
                m_Month = value
            End Set
        End Property

        Public Property Week As Integer
            Get
                Return m_Week
            End Get
            Set(ByVal value As Integer)
                m_Week = value
            End Set
        End Property

        Public Property DayOfWeek As Integer
            Get
                Return m_DayOfWeek
            End Get
            Set(ByVal value As Integer)
                m_DayOfWeek = value
            End Set
        End Property

        ''' <summary>
        ''' Converts the menu selections to stored bytes, so New(Any, Any, Any) yields 255 in every
        ''' field and IsEmpty returns True.
        ''' </summary>
        Public Sub New(ByVal monthMenu As StaticMonthMenu, _
                       ByVal weekMenu As StaticWeekMenu, _
                       ByVal weekDayMenu As StaticWeekDayMenu)

            Logger = LogManager.GetLogger(LoggerNameProvider.Model)
            Me.Month = ToMonthValue(monthMenu)
            Me.Week = ToWeekValue(weekMenu)
            Me.DayOfWeek = ToWeekDayValue(weekDayMenu)
        End Sub 'New

        ''' <summary>
        ''' Any becomes 255; every other menu value is stored as its numeric enum value.
        ''' </summary>
        Public Shared Function ToMonthValue(ByVal value As StaticMonthMenu) As Byte

            Select Case value

                Case StaticMonthMenu.Any
                    Return CByte(WeekAndDayInfo.Any)

                Case Else
                    Return CType(System.Convert.ToInt32(value), Byte)
            End Select

        End Function

        Public Shared Function ToWeekValue(ByVal value As StaticWeekMenu) As Byte

            Select Case value

                Case StaticWeekMenu.Any
                    Return CByte(WeekAndDayInfo.Any)

                Case Else
                    Return CType(System.Convert.ToInt32(value), Byte)
            End Select

        End Function

        ''' <summary>
        ''' Sunday is mapped explicitly to 7 and Any to 255, while other weekdays keep their enum
        ''' number. ToWeekDayEnum reverses this mapping.
        ''' </summary>
        Public Shared Function ToWeekDayValue(ByVal value As StaticWeekDayMenu) As Byte

            Select Case value

                Case StaticWeekDayMenu.Sunday
                    Return WeekAndDayInfo.Sunday

                Case StaticWeekDayMenu.Any
                    Return CByte(WeekAndDayInfo.Any)

                Case Else
                    Return CType(System.Convert.ToInt32(value), Byte)
            End Select
        End Function

        ''' <summary>
        ''' Unknown bytes, for example 0 or 20, fall back to Any rather than producing an undefined
        ''' enum value.
        ''' </summary>
        Public Shared Function ToMonthEnum(ByVal value As Byte) As StaticMonthMenu
            Select Case value

                Case CByte(WeekAndDayInfo.Any)
                    Return StaticMonthMenu.Any

                Case 1 To 14
                    Return CType(value, StaticMonthMenu)

                Case Else
                    Return StaticMonthMenu.Any
            End Select
        End Function

        ''' <summary>
        ''' Accepts week numbers 1 to 6; any other byte, not only 255, maps to Any.
        ''' </summary>
        Public Shared Function ToWeekEnum(ByVal value As Byte) As StaticWeekMenu

            Select Case value

                Case CByte(WeekAndDayInfo.Any)
                    Return StaticWeekMenu.Any

                Case 1 To 6
                    Return CType(value, StaticWeekMenu)

                Case Else
                    Return StaticWeekMenu.Any
            End Select
        End Function

        ''' <summary>
        ''' 7 maps to Sunday and 1 to 6 are cast directly. Anything else, including 0, becomes Any.
        ''' </summary>
        Public Shared Function ToWeekDayEnum(ByVal value As Byte) As StaticWeekDayMenu

            Select Case value

                Case CByte(WeekAndDayInfo.Any)
                    Return StaticWeekDayMenu.Any

                Case WeekAndDayInfo.Sunday
                    Return StaticWeekDayMenu.Sunday

                Case 1 To 6
                    Return CType(value, StaticWeekDayMenu)

                Case Else
                    Return StaticWeekDayMenu.Any
            End Select
        End Function
#Region "Binary Data"

        ''' <summary>
        ''' Fills the buffer with 0xFF before WriteData overwrites all three positions.
        ''' </summary>
        Public Function GetBuffer() As Byte() Implements IBinaryData.GetBuffer
            Dim Result As Byte() = Array.GetArrayInitializedByValue(Of Byte)(Length, &HFF)

            WriteData(Result, 0)
            Return Result
        End Function

        ''' <summary>
        ''' Copies the bytes without validation, so a week byte of 9 is stored as 9.
        ''' </summary>
        Public Sub ReadData(ByVal value As Byte(), ByVal offset As Integer) Implements IBinaryData.ReadData
            Month = value(offset + MonthOffset)
            Week = value(offset + WeekOffset)
            DayOfWeek = value(offset + WeekDayOffset)
        End Sub

        ''' <summary>
        ''' CByte throws OverflowException for a stored value outside 0 to 255, for example one
        ''' loaded from XML.
        ''' </summary>
        Public Sub WriteData(ByRef value As Byte(), ByVal offset As Integer) Implements IBinaryData.WriteData
            value(0 + offset) = CByte(Month)
            value(1 + offset) = CByte(Week)
            value(2 + offset) = CByte(DayOfWeek)
        End Sub

        ''' <summary>
        ''' True when value is non-null and has at least offset + 3 bytes.
        ''' </summary>
        Protected Function IsArrayCompatible(ByVal value As Byte(), ByVal offset As Integer) As Boolean
            Return Not value Is Nothing AndAlso Not value.Length < (Length + offset)
        End Function

#End Region

        ''' <summary>
        ''' Every combination counts as valid; ranges are enforced only by the enum conversions.
        ''' </summary>
        Public Function IsValidData() As Boolean Implements IBinaryData.IsValidData
            Return True
        End Function

#Region "XmlData"

        ''' <summary>
        ''' Each field becomes a child element with a Value attribute inside the named element, and
        ''' ReadXml reads back the same child names.
        ''' </summary>
        Public Sub WriteXml(ByVal writer As XmlWriter, ByVal name As String) Implements IBinaryData.WriteXml
            writer.WriteStartElement(name)
            writer.WriteStartElement("Month")
            Text.WriteXmlAttribute(writer, "Value", CStr(Month))
            writer.WriteEndElement()
            writer.WriteStartElement("Week")
            Text.WriteXmlAttribute(writer, "Value", CStr(Week))
            writer.WriteEndElement()
            writer.WriteStartElement("DayOfWeek")
            Text.WriteXmlAttribute(writer, "Value", CStr(DayOfWeek))
            writer.WriteEndElement()
            writer.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Stores whatever integer each Value attribute holds, with no range check and no Any
        ''' substitution.
        ''' </summary>
        Public Sub ReadXml(ByVal root As XmlElement) Implements IBinaryData.ReadXml

            Dim element As XmlElement

            element = CType(root.SelectSingleNode("Month"), XmlElement)
            Month = System.Convert.ToInt32(Text.ReadXmlAttribute(element, "Value"))

            element = CType(root.SelectSingleNode("Week"), XmlElement)
            Week = System.Convert.ToInt32(Text.ReadXmlAttribute(element, "Value"))

            element = CType(root.SelectSingleNode("DayOfWeek"), XmlElement)
            DayOfWeek = System.Convert.ToInt32(Text.ReadXmlAttribute(element, "Value"))
        End Sub

#End Region

        ''' <summary>
        ''' Month and week are rendered through the Tool.Date helpers, and the weekday through
        ''' ToWeekDayEnum, so 7 prints as Sunday.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return String.Format("{0}: {1} - {2} week - {3}", _
            TypeName(Me), Braretix.Scheduler.Tool.Date.GetMonthName(Month), Braretix.Scheduler.Tool.Date.GetOrdinalNumber(Week), ToWeekDayEnum(CByte(DayOfWeek)).ToString())
        End Function

        ''' <summary>
        ''' Delegates to Tool.Date.IsMonthSelected, passing the stored month cast to
        ''' StaticMonthMenu.
        ''' </summary>
        Public Function IsMonthSelected(ByVal monthNumber As Integer) As Boolean
            Return Braretix.Scheduler.Tool.Date.IsMonthSelected(monthNumber, CType(Month, StaticMonthMenu))
        End Function

        ''' <summary>
        ''' Any matches every weekday. Otherwise the caller's weekday number is converted by
        ''' DateInfo.ToWeekDay and compared with the stored byte.
        ''' </summary>
        Public Function IsWeekDaySelected(ByVal weekDayNumber As Integer) As Boolean
            If (DayOfWeek.Equals(WeekAndDayInfo.Any) OrElse DateInfo.ToWeekDay(CType(weekDayNumber, StaticWeekDayMenu)).Equals(DayOfWeek)) Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' A day matches only when weekday, week and month all match; AndAlso stops at the first
        ''' failing test.
        ''' </summary>
        Public Function IsDaySelected(ByVal value As Infragistics.Win.UltraWinSchedule.Day) As Boolean
            Dim Result As Boolean = True

            Result = IsWeekDaySelected(System.Convert.ToInt32(value.DayOfWeek.DayOfTheWeek)) AndAlso
                     IsWeekSelected(value.DayNumber, value.Month) AndAlso
                     IsMonthSelected(value.Month.MonthNumber)

            Return Result
        End Function

        ''' <summary>
        ''' Computes the first day of a seven-day window and tests dayNumber against it. Week 2
        ''' gives days 8 to 14. LastWeek starts at DaysInMonth minus 6, so a 30-day month gives 24
        ''' to 30 and a 31-day month gives 25 to 31. Any returns True without computing a window.
        ''' </summary>
        Public Function IsWeekSelected(ByVal dayNumber As Integer, ByVal monthInfo As Month) As Boolean
            Dim FirstDayOf1rstWeek As Integer = 0

            Select Case Week
                Case LastWeek
                    FirstDayOf1rstWeek = (monthInfo.DaysInMonth - LastWeek)

                Case WeekAndDayInfo.Any
                    Return True

                Case Else
                    FirstDayOf1rstWeek = 1 + ((Week - 1) * 7)
            End Select

            Return (FirstDayOf1rstWeek <= dayNumber AndAlso dayNumber < (FirstDayOf1rstWeek + 7))
        End Function

        ''' <summary>
        ''' Empty only when month, week and weekday all hold Any.
        ''' </summary>
        Public Function IsEmpty() As Boolean Implements IBinaryData.IsEmpty
            If Month.Equals(WeekAndDayInfo.Any) Then
                If Week.Equals(WeekAndDayInfo.Any) Then
                    If DayOfWeek.Equals(WeekAndDayInfo.Any) Then
                        Return True
                    End If
                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' Adds day-of-week, week-of-month and month in that order, writing JSON null for Any and
        ''' the stored number otherwise; weekday 7 is emitted as 7.
        ''' </summary>
        Public Shared Sub WriteDeviceFormatWeekAndDayJsonNode(ByVal parentNode As JObject, ByVal weekNDay As WeekAndDayInfo)
            If weekNDay.DayOfWeek = WeekAndDayInfo.Any Then
                parentNode.Add(New JProperty("day-of-week", Nothing))
            Else
                parentNode.Add(New JProperty("day-of-week", weekNDay.DayOfWeek))
            End If

            If weekNDay.Week = WeekAndDayInfo.Any Then
                parentNode.Add(New JProperty("week-of-month", Nothing))
            Else
                parentNode.Add(New JProperty("week-of-month", weekNDay.Week))
            End If

            If weekNDay.Month = WeekAndDayInfo.Any Then
                parentNode.Add(New JProperty("month", Nothing))
            Else
                parentNode.Add(New JProperty("month", weekNDay.Month))
            End If
        End Sub

    End Class

End Namespace
