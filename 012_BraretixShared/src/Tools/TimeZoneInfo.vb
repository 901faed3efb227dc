Imports Microsoft.Win32

Namespace Tools

    ''' <summary>
    ''' Contains time zone information as read in windows registry.
    ''' 
    ''' Casing: Insensitive
    ''' </summary>
    ''' <remarks></remarks>
    <System.Diagnostics.DebuggerDisplay("{m_DisplayName}")> _
    Public Class TimeZoneInfo
        ''' <summary>
        ''' Inside this namespace this class shadows System.TimeZoneInfo. The key is opened
        ''' read-only under HKEY_LOCAL_MACHINE, and each subkey is one zone.
        ''' </summary>
        Private Const TimeZonesRegistryKeyName As String =
                      "SOFTWARE\Microsoft\Windows NT\CurrentVersion\Time Zones"

        ''' <summary>
        ''' Filled once by GetTimeZones and shared by every caller. It is never cleared, so zones
        ''' added later are not seen until the process restarts.
        ''' </summary>
        Private Shared _AllZones As TimeZoneInfo()
        Private m_DisplayName As String
        ''' <summary>
        ''' Biases are in minutes, with UTC = local time + bias. Example: a zone at UTC+1 has Bias
        ''' -60.
        ''' </summary>
        Private m_Bias As Integer
        Private m_StandardName As String
        Private m_StandardDate As DateTime
        Private m_StandardBias As Integer
        Private m_DaylightName As String
        Private m_DaylightDate As DateTime
        Private m_DaylightBias As Integer

        ''' <summary>
        ''' Contains the displayed time zone name
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property DisplayName() As String
            Get
                Return m_DisplayName
            End Get
        End Property

        ''' <summary>
        ''' Gets the time zone bias from GMT
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Bias() As Integer
            Get
                Return m_Bias
            End Get
        End Property

        ''' <summary>
        ''' Gets the standard time zone name to use when not in daylight saving time
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property StandardName() As String
            Get
                Return m_StandardName
            End Get
        End Property

        ''' <summary>
        ''' The transition date resolved for the current year, or MinValue when the zone defines
        ''' none.
        ''' </summary>
        Public ReadOnly Property StandardDate() As Date
            Get
                Return m_StandardDate
            End Get
        End Property

        ''' <summary>
        ''' Gets the standard time zone bias when not in daylight saving time
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property StandardBias() As Integer
            Get
                Return m_StandardBias
            End Get
        End Property

        ''' <summary>
        ''' Gets the time zone name to use when in daylight saving time
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property DaylightName() As String
            Get
                Return m_DaylightName
            End Get
        End Property

        ''' <summary>
        ''' Resolved the same way as StandardDate, from the second date block.
        ''' </summary>
        Public ReadOnly Property DaylightDate() As Date
            Get
                Return m_DaylightDate
            End Get
        End Property

        ''' <summary>
        ''' Gets the time zone bias when in daylight saving time
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property DaylightBias() As Integer
            Get
                Return m_DaylightBias
            End Get
        End Property

        ''' <summary>
        ''' Private, so instances only come from the registry (or the system's zones) through GetTimeZones.
        ''' </summary>
        Private Sub New()

        End Sub

        ''' <summary>
        ''' Gets the list of time zones available on the operating system 
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetTimeZones() As TimeZoneInfo()
            ' Later calls return this same array instance, so changing its elements affects every
            ' caller.
            If _AllZones IsNot Nothing Then Return _AllZones

            Dim zones As List(Of TimeZoneInfo) = New List(Of TimeZoneInfo)
            Dim zonesKey As RegistryKey = _
                Registry.LocalMachine.OpenSubKey(TimeZonesRegistryKeyName, False)

            Dim zoneProps As TimeZoneInfo
            If zonesKey IsNot Nothing Then
                For Each zone As String In zonesKey.GetSubKeyNames()
                    zoneProps = New TimeZoneInfo
                    ' If one subkey lacks a usable TZI value, the decode throws. The whole load
                    ' then aborts and nothing is cached.
                    zoneProps.DecodeRegistryKey(zonesKey.OpenSubKey(zone))
                    zones.Add(zoneProps)
                Next
            Else
                ' No Windows registry (Mono): the zones the system itself knows.
                For Each zone As Global.System.TimeZoneInfo In Global.System.TimeZoneInfo.GetSystemTimeZones()
                    zoneProps = New TimeZoneInfo
                    zoneProps.DecodeSystemTimeZone(zone)
                    zones.Add(zoneProps)
                Next
            End If

            ' Sorts by descending Bias, then by display name.
            zones.Sort(AddressOf OnCompareZones)

            _AllZones = zones.ToArray()

            Return _AllZones

        End Function

        ''' <summary>
        ''' Decodes the content of the registry subkey about a specific time zone
        ''' </summary>
        ''' <param name="key"></param>
        ''' <remarks></remarks>
        Private Sub DecodeRegistryKey(ByVal key As RegistryKey)
            ' Missing values come back as Nothing.
            m_DisplayName = key.GetValue("Display")
            m_DaylightName = key.GetValue("Dlt")
            m_StandardName = key.GetValue("Std")
            ' TZI layout: three Int32 biases at offsets 0, 4 and 8, then two 16-byte date blocks
            ' at 12 and 28, 44 bytes in all.
            Dim tziBytes() As Byte = CType(key.GetValue("TZI"), Byte())
            m_Bias = BitConverter.ToInt32(tziBytes, 0)
            m_StandardBias = BitConverter.ToInt32(tziBytes, 4)
            m_DaylightBias = BitConverter.ToInt32(tziBytes, 8)
            m_StandardDate = DecodeSystemDate(tziBytes, 12)
            m_DaylightDate = DecodeSystemDate(tziBytes, 28)
        End Sub

        ''' <summary>
        ''' Takes the same values from a zone of the system: the biases in minutes (UTC = local
        ''' time + bias) and the transitions of this year's daylight rule, none when it has no rule.
        ''' </summary>
        Private Sub DecodeSystemTimeZone(ByVal zone As Global.System.TimeZoneInfo)
            m_DisplayName = zone.DisplayName
            m_DaylightName = zone.DaylightName
            m_StandardName = zone.StandardName
            m_Bias = -CInt(zone.BaseUtcOffset.TotalMinutes)
            m_StandardDate = DateTime.MinValue
            m_DaylightDate = DateTime.MinValue
            For Each rule As Global.System.TimeZoneInfo.AdjustmentRule In zone.GetAdjustmentRules()
                If rule.DateStart.Year <= DateTime.Now.Year AndAlso rule.DateEnd.Year >= DateTime.Now.Year Then
                    m_DaylightBias = -CInt(rule.DaylightDelta.TotalMinutes)
                    m_StandardDate = GetTransitionDate(rule.DaylightTransitionEnd)
                    m_DaylightDate = GetTransitionDate(rule.DaylightTransitionStart)
                End If
            Next
        End Sub

        ''' <summary>
        ''' The date of a transition in the current year, found as DecodeSystemDate does.
        ''' </summary>
        Private Shared Function GetTransitionDate(ByVal transition As Global.System.TimeZoneInfo.TransitionTime) As DateTime
            Dim time As TimeSpan = transition.TimeOfDay.TimeOfDay
            If transition.IsFixedDateRule Then
                ' Counted from the first of the month, so a 29 February gives 1 March in other years.
                Return New DateTime(DateTime.Now.Year, transition.Month, 1).AddDays(transition.Day - 1) + time
            End If
            Dim sDate As New DateTime(DateTime.Now.Year, transition.Month, 1)
            Dim dayOffset As Integer = transition.DayOfWeek - sDate.DayOfWeek
            sDate = sDate.AddDays(If(dayOffset >= 0, dayOffset, 7 + dayOffset) + (transition.Week - 1) * 7)
            If sDate.Month <> transition.Month Then
                sDate = sDate.AddDays(-7)
            End If
            Return sDate + time
        End Function

        ''' <summary>
        ''' Converts a SYSTEMTIME structure into <see cref="DateTime"/>
        ''' </summary>
        ''' <param name="dateBytes">The byte array containing the TZI structure</param>
        ''' <param name="startOffset">The start offset of the SYSTEMTIME structure</param>
        ''' <returns>The translated DateTime</returns>
        ''' <remarks></remarks>
        Private Function DecodeSystemDate(ByVal dateBytes As Byte(), ByVal startOffset As Integer) As DateTime
            ' Each field is an unsigned 16-bit word at an even offset inside the block. The word
            ' at offset 0 is not read.
            Dim year As Integer = BitConverter.ToUInt16(dateBytes, startOffset + 2)
            Dim wDay As Integer = BitConverter.ToUInt16(dateBytes, startOffset + 4)
            Dim wWeek As Integer = BitConverter.ToUInt16(dateBytes, startOffset + 6)
            Dim wHour As Integer = BitConverter.ToUInt16(dateBytes, startOffset + 8)
            Dim wMinute As Integer = BitConverter.ToUInt16(dateBytes, startOffset + 10)
            Dim wMilliseconds As Integer = BitConverter.ToUInt16(dateBytes, startOffset + 12)

            ' A zero in this word means the zone defines no transition, and MinValue marks that
            ' case.
            If year = 0 Then Return DateTime.MinValue

            ' Starts on the first of that month in the current calendar year, so the result
            ' changes with the year of the call.
            Dim sDate As New DateTime(DateTime.Now.Year, year, 1, wHour, wMinute, wMilliseconds)
            ' Example: if the 1st is a Wednesday (3) and wDay is 0 (Sunday), dayOffset is -3, so 4
            ' days are added to reach the first Sunday.
            Dim dayOffset As Integer = wDay - sDate.DayOfWeek
            sDate = sDate.AddDays(IIf(dayOffset >= 0, dayOffset, 7 + dayOffset))
            ' wWeek 1 keeps the first occurrence, and each further week adds 7 days.
            sDate = sDate.AddDays((wWeek - 1) * 7)

            ' Stepping past the month's end moves back one week, so wWeek 5 gives the last such
            ' weekday in the month.
            If sDate.Month <> year Then
                sDate = sDate.AddDays(-7)
            End If

            Return sDate
        End Function

        ''' <summary>
        ''' Finds the time zone information associated to a standard name
        ''' </summary>
        ''' <param name="standardName">standard name</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overloads Shared Function FromStandardName(ByVal standardName As String) As TimeZoneInfo
            ' Loads and caches the registry data on first use.
            Dim timeZones As TimeZoneInfo() = TimeZoneInfo.GetTimeZones()
            Dim zoneRes As TimeZoneInfo
            Dim timeZone As TimeZoneInfo

            For Each timeZone In timeZones
                ' The match ignores case. The first zone in sorted order wins, and Nothing is
                ' returned when none match.
                If (String.Equals(timeZone.StandardName, standardName,
                                            StringComparison.InvariantCultureIgnoreCase)) Then
                    zoneRes = timeZone
                    Exit For
                End If
            Next

            Return zoneRes

        End Function

        ''' <summary>
        ''' Gets all the time zones GMT bias matching the offset given in parameter
        ''' </summary>
        ''' <param name="offset"></param>
        ''' <returns>An empty list if there isn't any time zone associated to the offset given in parameter, or a list of all the time zones found</returns>
        ''' <remarks></remarks>
        Public Overloads Shared Function GetTimeZoneInfos(ByVal offset As Integer) As List(Of TimeZoneInfo)
            Dim matchingTimeZones As New List(Of TimeZoneInfo)
            Dim timeZones As TimeZoneInfo() = TimeZoneInfo.GetTimeZones()

            For Each timeZone As TimeZoneInfo In timeZones
                ' Exact match on Bias in minutes. The result keeps the sorted order and is empty
                ' when nothing matches.
                If timeZone.Bias = offset Then matchingTimeZones.Add(timeZone)
            Next

            Return matchingTimeZones

        End Function

        ''' <summary>
        ''' Gets the display name of the time zone
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function ToString() As String
            ' List and combo controls show items through ToString, so they display this name.
            Return Me.DisplayName
		End Function

		Public Overrides Function Equals(ByVal obj As Object) As Boolean
			If obj Is Nothing OrElse Not TypeOf obj Is TimeZoneInfo Then Return False
			' Only StandardName takes part in equality.
			Return Me.StandardName = CType(obj, TimeZoneInfo).StandardName
		End Function

		Private Shared Function OnCompareZones(ByVal x As TimeZoneInfo, _
                                           ByVal y As TimeZoneInfo) As Integer
			If x.Bias = y.Bias Then
				' Equal biases are ordered by DisplayName using a culture-sensitive comparison.
				Return x.DisplayName.CompareTo(y.DisplayName)
			Else
				' Negated so the larger Bias sorts first. Example: Bias 300 comes before Bias -60.
				Return -(Comparer.Default.Compare(x.Bias, y.Bias))
			End If
		End Function
	End Class

End Namespace
