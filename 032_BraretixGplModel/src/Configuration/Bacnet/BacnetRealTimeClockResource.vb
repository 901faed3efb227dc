' Holds a BACnet real-time-clock resource as typed entries in the inherited Properties collection:
' a time zone name, a UTC offset in minutes, and a daylight-saving rule given as week rank,
' weekday, month, hour and minute for both start and stop. InitializeProperties registers the
' entries, fills them from the host's current time zone and then calls Save. Assigning
' TimeZoneName outside deserialization, updates and device reads calls LoadTimeZone, which
' rewrites the offset and DST fields from a zone lookup. ReadConfigurationFromDevice goes the
' other way: GetTimeZoneName scores each zone that has the read UTC offset and picks a name.
' InternalConfigureDevice copies UtcOffset into the BACnet device object before the base
' configuration runs.
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Network.Data.Bacnet.Services
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools

Namespace Configuration.Bacnet

    <Serializable>
    <ComponentModel.Description("Real Time Clock")>
    <DefaultResourceMode(ResourceMode.SingleIndex Or ResourceMode.SingleResource Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed)>
    <Braretix.Gpl.Model.Configuration.Common.ResourceConfigurationInfo("RTC")>
    Public Class BacnetRealTimeClockResource
        Inherits Braretix.Gpl.Model.Configuration.Bacnet.BacnetResource

        ''' <summary>
        ''' Each accessor looks its entry up by a name string and casts it, so the string and the
        ''' type must match what InitializeProperties registers.
        ''' </summary>
        Public ReadOnly Property TimeZoneName() As Braretix.Gpl.Model.Configuration.StringProperty
            Get
                Return CType(Properties("TimeZoneName"), StringProperty)
            End Get
        End Property

        ''' <summary>
        ''' Signed 16-bit minutes, filled from the zone's Bias in LoadTimeZone and used by
        ''' GetTimeZoneName to filter candidate zones.
        ''' </summary>
        Public ReadOnly Property UtcOffset() As Braretix.Gpl.Model.Configuration.Common.ScalarWithUnitsProperty
            Get
                Return CType(Properties("UtcOffset"), Braretix.Gpl.Model.Configuration.Common.ScalarWithUnitsProperty)
            End Get
        End Property

        ''' <summary>
        ''' Holds the week of the month as Ceiling(day / 7) cast to WeekRankOfMonth, so days 1–7
        ''' give 1, days 8–14 give 2, and days 29–31 give 5.
        ''' </summary>
        Public ReadOnly Property DstWeekStart() As Braretix.Gpl.Model.Configuration.EnumerationProperty(Of Braretix.Gpl.Model.Configuration.Common.WeekRankOfMonth)
            Get
                Return CType(Properties("DstWeekStart"), EnumerationProperty(Of Braretix.Gpl.Model.Configuration.Common.WeekRankOfMonth))
            End Get
        End Property

        Public ReadOnly Property DstDayStart() As Braretix.Gpl.Model.Configuration.EnumerationProperty(Of DayOfWeek)
            Get
                Return CType(Properties("DstDayStart"), EnumerationProperty(Of DayOfWeek))
            End Get
        End Property

        Public ReadOnly Property DstMonthStart() As Braretix.Gpl.Model.Configuration.EnumerationProperty(Of Braretix.Gpl.Model.Configuration.Bacnet.MonthOfYear)
            Get
                Return CType(Properties("DstMonthStart"), EnumerationProperty(Of Braretix.Gpl.Model.Configuration.Bacnet.MonthOfYear))
            End Get
        End Property

        Public ReadOnly Property DstHourStart() As Braretix.Gpl.Model.Configuration.ScalarProperty
            Get
                Return CType(Properties("DstHourStart"), Braretix.Gpl.Model.Configuration.ScalarProperty)
            End Get
        End Property

        Public ReadOnly Property DstMinuteStart() As Braretix.Gpl.Model.Configuration.ScalarProperty
            Get
                Return CType(Properties("DstMinuteStart"), Braretix.Gpl.Model.Configuration.ScalarProperty)
            End Get
        End Property

        Public ReadOnly Property DstWeekStop() As Braretix.Gpl.Model.Configuration.EnumerationProperty(Of Braretix.Gpl.Model.Configuration.Common.WeekRankOfMonth)
            Get
                Return CType(Properties("DstWeekStop"), EnumerationProperty(Of Braretix.Gpl.Model.Configuration.Common.WeekRankOfMonth))
            End Get
        End Property

        Public ReadOnly Property DstDayStop() As Braretix.Gpl.Model.Configuration.EnumerationProperty(Of DayOfWeek)
            Get
                Return CType(Properties("DstDayStop"), EnumerationProperty(Of DayOfWeek))
            End Get
        End Property

        Public ReadOnly Property DstMonthStop() As Braretix.Gpl.Model.Configuration.EnumerationProperty(Of Braretix.Gpl.Model.Configuration.Bacnet.MonthOfYear)
            Get
                Return CType(Properties("DstMonthStop"), EnumerationProperty(Of Braretix.Gpl.Model.Configuration.Bacnet.MonthOfYear))
            End Get
        End Property

        Public ReadOnly Property DstHourStop() As Braretix.Gpl.Model.Configuration.ScalarProperty
            Get
                Return CType(Properties("DstHourStop"), Braretix.Gpl.Model.Configuration.ScalarProperty)
            End Get
        End Property

        Public ReadOnly Property DstMinuteStop() As Braretix.Gpl.Model.Configuration.ScalarProperty
            Get
                Return CType(Properties("DstMinuteStop"), Braretix.Gpl.Model.Configuration.ScalarProperty)
            End Get
        End Property

        ''' <summary>
        ''' Unsigned 8-bit minutes set to the negated DaylightBias, so a DaylightBias of -60 is
        ''' stored as 60.
        ''' </summary>
        Public ReadOnly Property DstMinuteOffset() As Braretix.Gpl.Model.Configuration.Common.ScalarWithUnitsProperty
            Get
                Return CType(Properties("DstMinuteOffset"), Braretix.Gpl.Model.Configuration.Common.ScalarWithUnitsProperty)
            End Get
        End Property

        Public ReadOnly Property DstEnabled() As Braretix.Gpl.Model.Configuration.BooleanProperty
            Get
                Return CType(Properties("DstEnabled"), BooleanProperty)
            End Get
        End Property
#Region " Constructor and initializer "

        Public Sub New(ByVal index As Integer)
            MyBase.New(index)
        End Sub

        ''' <summary>
        ''' Deserialization constructor. It goes with the Serializable attribute, and the base reads
        ''' the stored state.
        ''' </summary>
        Protected Sub New(ByVal info As Runtime.Serialization.SerializationInfo, ByVal context As Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' Every entry must be added before the typed accessors below are used. The accessors cast
        ''' by name, so LoadTimeZone and FreezeUnits can only run after all Add calls.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()

            Properties.Add(New StringProperty(Me, "TimeZoneName"))
            ' The name is kept out of the binary stream, so ReadConfigurationFromDevice rebuilds
            ' it from the other fields through GetTimeZoneName.
            TimeZoneName.IncludeInBinaryStream = False

            Properties.Add(New Braretix.Gpl.Model.Configuration.Common.ScalarWithUnitsProperty(Me, "UtcOffset", ScalarPropertyType.SignedInteger16Bits, Network.Data.Units.UnitsManager.GetUnit(Network.Data.Units.EngineeringUnits.dtc_minutes)))
            Properties.Add(New EnumerationProperty(Of Braretix.Gpl.Model.Configuration.Common.WeekRankOfMonth)(Me, "DstWeekStart", Braretix.Gpl.Model.Configuration.Common.WeekRankOfMonth.First))
            Properties.Add(New EnumerationProperty(Of DayOfWeek)(Me, "DstDayStart", DayOfWeek.Monday))
            Properties.Add(New EnumerationProperty(Of MonthOfYear)(Me, "DstMonthStart", Configuration.Bacnet.MonthOfYear.January))
            Properties.Add(New ScalarProperty(Me, "DstHourStart", ScalarPropertyType.UnsignedInteger8Bits))
            Properties.Add(New ScalarProperty(Me, "DstMinuteStart", ScalarPropertyType.UnsignedInteger8Bits))
            Properties.Add(New EnumerationProperty(Of Braretix.Gpl.Model.Configuration.Common.WeekRankOfMonth)(Me, "DstWeekStop", Braretix.Gpl.Model.Configuration.Common.WeekRankOfMonth.First))
            Properties.Add(New EnumerationProperty(Of DayOfWeek)(Me, "DstDayStop", DayOfWeek.Monday))
            Properties.Add(New EnumerationProperty(Of MonthOfYear)(Me, "DstMonthStop", Configuration.Bacnet.MonthOfYear.January))
            Properties.Add(New ScalarProperty(Me, "DstHourStop", ScalarPropertyType.UnsignedInteger8Bits))
            Properties.Add(New ScalarProperty(Me, "DstMinuteStop", ScalarPropertyType.UnsignedInteger8Bits))
            Properties.Add(New Braretix.Gpl.Model.Configuration.Common.ScalarWithUnitsProperty(Me, "DstMinuteOffset", ScalarPropertyType.UnsignedInteger8Bits, Network.Data.Units.UnitsManager.GetUnit(Network.Data.Units.EngineeringUnits.dtc_minutes)))
            Properties.Add(New BooleanProperty(Me, "DstEnabled"))
            Properties.Add(New ScalarProperty(Me, "Unused", ScalarPropertyType.UnsignedInteger8Bits))

            ' Seeds the fields from the host's zone, matched by its standard name. If the lookup
            ' yields Nothing, LoadTimeZone applies its fixed defaults.
            LoadTimeZone(Braretix.Shared.Tools.TimeZoneInfo.FromStandardName(TimeZone.CurrentTimeZone.StandardName))

            UtcOffset.FreezeUnits = True
            DstMinuteOffset.FreezeUnits = True

            ' Save runs only after the registration, the zone loading and the unit freezing are
            ' all done.
            Save()

        End Sub

#End Region

#Region " Protected sub: LoadTimeZone "

        ''' <summary>
        ''' Copies a zone into the DST fields. When zoneInfo is Nothing, it applies fixed defaults
        ''' and leaves TimeZoneName and UtcOffset unchanged.
        ''' </summary>
        Protected Sub LoadTimeZone(ByVal zoneInfo As Braretix.Shared.Tools.TimeZoneInfo)

            If zoneInfo IsNot Nothing Then
                TimeZoneName.Value = zoneInfo.StandardName
                UtcOffset.Value = zoneInfo.Bias
                DstDayStart.Value = zoneInfo.DaylightDate.DayOfWeek
                DstDayStop.Value = zoneInfo.StandardDate.DayOfWeek
                ' DST counts as enabled only when the daylight and standard transition dates
                ' differ. GetTimeZoneName uses the same test when scoring.
                DstEnabled.Value = (zoneInfo.DaylightDate <> zoneInfo.StandardDate)
                DstHourStart.Value = zoneInfo.DaylightDate.Hour
                DstHourStop.Value = zoneInfo.StandardDate.Hour
                DstMinuteOffset.Value = -zoneInfo.DaylightBias
                DstMonthStart.Value = CType(zoneInfo.DaylightDate.Month, MonthOfYear)
                DstMonthStop.Value = CType(zoneInfo.StandardDate.Month, MonthOfYear)
                ' Example: DaylightDate.Day = 8 gives Ceiling(8 / 7) = 2, and Day = 15 gives 3.
                ' GetTimeZoneName uses the same formula, so a loaded zone matches itself.
                DstWeekStart.Value = CType(CInt(Math.Ceiling(zoneInfo.DaylightDate.Day / 7)), Braretix.Gpl.Model.Configuration.Common.WeekRankOfMonth)
                DstWeekStop.Value = CType(CInt(Math.Ceiling(zoneInfo.StandardDate.Day / 7)), Braretix.Gpl.Model.Configuration.Common.WeekRankOfMonth)
            Else
                ' Defaults: both transitions fall on Sunday at 2:00 with a 60-minute shift,
                ' starting in the second week of March and ending in the first week of November.
                DstDayStart.Value = DayOfWeek.Sunday
                DstDayStop.Value = DayOfWeek.Sunday
                DstEnabled.Value = True
                DstHourStart.Value = 2
                DstHourStop.Value = 2
                DstMinuteOffset.Value = 60
                DstMonthStart.Value = MonthOfYear.March
                DstMonthStop.Value = MonthOfYear.November
                DstWeekStart.Value = Braretix.Gpl.Model.Configuration.Common.WeekRankOfMonth.Second
                DstWeekStop.Value = Braretix.Gpl.Model.Configuration.Common.WeekRankOfMonth.First
            End If

        End Sub

#End Region

#Region " Protected overriden sub: InternalConfigureDevice "


        ''' <summary>
        ''' The offset is pushed into the device object first, so the base configuration sees the
        ''' resource's current UtcOffset.
        ''' </summary>
        Protected Overrides Sub InternalConfigureDevice(platform As Platform)

            Me.UpdateUtcOffsetPropertyFromResource()
            MyBase.InternalConfigureDevice(platform)

        End Sub

        ''' <summary>
        ''' Dereferences the service returned by GetService without a check, so the device must
        ''' provide an IBacnetService.
        ''' </summary>
        Public Sub UpdateUtcOffsetPropertyFromResource()

            Dim service As IBacnetService
            service = Me.DevicePlatform.Device.GetService(Of IBacnetService)()

            ' CInt converts the scalar value to the device object's offset, and the offset
            ' property is then saved on the device object.
            service.DeviceObject.UtcOffset = CInt(UtcOffset.Value)
            service.DeviceObject.UtcOffsetProperty.Save()
        End Sub

#End Region

#Region " Overriden protected sub: OnResourcePropertyChanged "

        Protected Overrides Sub OnResourcePropertyChanged(ByVal e As ResourcePropertyChangedEventArgs)

            ' The base handler runs first. Only then is a TimeZoneName change turned into a zone
            ' reload.
            MyBase.OnResourcePropertyChanged(e)

            ' The zone is reloaded only for a direct change of TimeZoneName. During
            ' deserialization, an update or a read from the device, the stored DST fields are kept.
            If Not Deserializing AndAlso Not InUpdate AndAlso Not m_ReadingFromDevice AndAlso e.Property Is TimeZoneName Then LoadTimeZone(Braretix.Shared.Tools.TimeZoneInfo.FromStandardName(TimeZoneName.Value))

        End Sub

#End Region

#Region " Overriden public sub: ReadConfigurationFromDevice "

        ''' <summary>
        ''' The flag is NonSerialized because it is only True while ReadConfigurationFromDevice
        ''' assigns the name.
        ''' </summary>
        <NonSerialized()>
        Private m_ReadingFromDevice As Boolean

        Public Overrides Sub ReadConfigurationFromDevice(platform As Platforms.Platform)

            ' The base read runs first, so GetTimeZoneName scores the values just read from the
            ' device.
            MyBase.ReadConfigurationFromDevice(platform)

            ' Assigning the name passes through OnResourcePropertyChanged. The flag keeps that
            ' from reloading the DST fields, so the values just read are kept.
            m_ReadingFromDevice = True
            ' Finally clears the flag even if the name lookup or the assignment throws, so later
            ' direct name changes still reload the zone.
            Try
                TimeZoneName.Value = GetTimeZoneName()
            Finally
                m_ReadingFromDevice = False
            End Try

        End Sub

        ''' <summary>
        ''' Picks the zone whose rule best matches the stored fields. Only zones with the stored UTC
        ''' offset are candidates, and each earns one point per matching field, ten at most. The
        ''' strict comparison keeps the earliest candidate on ties. Example: if two zones both score
        ''' 10, the first in the list is chosen.
        ''' </summary>
        Protected Function GetTimeZoneName() As String

            Dim zoneInfos As List(Of Braretix.Shared.Tools.TimeZoneInfo)
            zoneInfos = Braretix.Shared.Tools.TimeZoneInfo.GetTimeZoneInfos(CInt(UtcOffset.Value))

            ' An empty name together with equalityCount 0 means a candidate must score at least 1
            ' to be chosen.
            Dim name As String = String.Empty
            Dim equalityCount As Integer = 0, count As Integer

            For Each zoneInfo As Braretix.Shared.Tools.TimeZoneInfo In zoneInfos
                count = 0
                If DstDayStart.Value = zoneInfo.DaylightDate.DayOfWeek Then count += 1
                If DstDayStop.Value = zoneInfo.StandardDate.DayOfWeek Then count += 1
                If DstEnabled.Value = (zoneInfo.DaylightDate <> zoneInfo.StandardDate) Then count += 1
                If DstHourStart.Value = zoneInfo.DaylightDate.Hour Then count += 1
                If DstHourStop.Value = zoneInfo.StandardDate.Hour Then count += 1
                If DstMinuteOffset.Value = -zoneInfo.DaylightBias Then count += 1
                If CInt(DstMonthStart.Value) = zoneInfo.DaylightDate.Month Then count += 1
                If CInt(DstMonthStop.Value) = zoneInfo.StandardDate.Month Then count += 1
                ' Math.Ceiling returns a Double, so the integer week rank is compared against that
                ' Double.
                If CInt(DstWeekStart.Value) = Math.Ceiling(zoneInfo.DaylightDate.Day / 7) Then count += 1
                If CInt(DstWeekStop.Value) = Math.Ceiling(zoneInfo.StandardDate.Day / 7) Then count += 1

                If count > equalityCount Then
                    name = zoneInfo.StandardName
                    equalityCount = count
                End If
            Next

            ' If no candidate matches any field, the first zone with the same offset is used. With
            ' no candidates at all, String.Empty is returned.
            If String.IsNullOrEmpty(name) AndAlso zoneInfos.Count > 0 Then name = zoneInfos(0).StandardName

            Return name

        End Function

#End Region

    End Class

End Namespace
