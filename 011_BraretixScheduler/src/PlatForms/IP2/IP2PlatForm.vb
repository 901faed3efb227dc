' Loads calendars and schedules from an IP2 device as JSON over its REST API, turns them into the
' scheduler's BACnet IP model objects, and writes edited objects back as configuration-write
' requests. ReadDataFromDevice drives the load: calendars first, then schedules, each through a
' chain of small parsers that walk one JSON level at a time and fill the objects held by
' DataManager, adding a combo-box item for each object they create. Schedule parsing depends on
' order, because the schedule type decides how values are converted and the state-text enumeration
' must exist before default and transition values are parsed into it. Saving builds one JSON body
' per object holding two references, the BACnet object and its runtime datasource, and posts it to
' a single write path. Enumerations cannot be read or written on their own here.
Imports System.Text.RegularExpressions
Imports Braretix.Gpl.Info
Imports Braretix.Gpl.Model
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Bacnet.Services
Imports Braretix.Network.Data.Rest
Imports Braretix.Network.Data.Rest.Enumerations
Imports Braretix.Network.Data.Rest.Requests
Imports Braretix.Network.Data.Rest.Services
Imports Braretix.Network.Data.Rest.Services.V2.IP
Imports Braretix.Scheduler.Model
Imports Braretix.Scheduler.Model.Data
Imports Braretix.Scheduler.Model.Data.IP
Imports Braretix.Scheduler.Model.Enums
Imports Braretix.Scheduler.Model.Events
Imports Braretix.Scheduler.PlatForms.IP
Imports Braretix.Scheduler.Tool
Imports Braretix.Scheduler.UI
Imports Braretix.Scheduler.UI.Enums
Imports Braretix.Scheduler.UI.Items
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Runtime
Imports Newtonsoft.Json.Linq
Imports RestSharp

Namespace PlatForms.IP2
Public Class IP2PlatForm
    Inherits BacnetIPPlatForm

    ''' <summary>
    ''' Passes the schedule and calendar counts straight to BacnetIPPlatForm; this class adds no
    ''' state of its own.
    ''' </summary>
    Public Sub New(application As SchedulerApplication, scheduleCount As Integer, calendarCount As Integer)
        MyBase.New(application, scheduleCount, calendarCount)
    End Sub

    Public Overrides Function IsOfflineSupported() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' With refresh True, asks the device's RestDeviceInformationService to refresh and caches
    ''' whether its state is Operational in DeviceIsConfigOnline. With refresh False, the cached
    ''' value is returned without contacting the device, so it can be stale.
    ''' </summary>
    Protected Overrides Function IsDeviceConfigOnline(refresh As Boolean) As Boolean
        If refresh Then
            Device.GetService(Of V2.IP.RestDeviceInformationService)().RefreshState()
            DeviceIsConfigOnline = Device.GetService(Of V2.IP.RestDeviceInformationService)().State = RestDeviceStatus.Operational
        End If

        Return DeviceIsConfigOnline
    End Function

    ''' <summary>
    ''' Always reports that the device is not updating.
    ''' </summary>
    Protected Overrides Function IsDeviceUpdating() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Full reload from the device. IsConnectingWithDevice stays True for the whole call and is
    ''' reset in Finally whether or not the read fails. Any exception, including a bad JSON key or
    ''' an unsupported schedule type, is logged, shown to the user, and disables the application.
    ''' </summary>
    Public Overrides Sub ReadDataFromDevice()

        Me.IsConnectingWithDevice = True

        Try

            ' The selection is kept aside and cleared while objects are rebuilt, then handed back
            ' to ResetSelectedObject once both reads are done.
            Dim selectedObject = Me.DataManager.SelectedDataObject
            Me.DataManager.SelectedDataObject = Nothing

            'UPDATE PROGRESS BAR
            Me.OnPropertyChanged(New PropertyChangedArgs(Me, String.Format("Loading calendars and schedules from database"), String.Empty, "ActionProgress"))

            Me.ReadCalendarsFromDevice()

            'UPDATE PROGRESS BAR
            Me.OnPropertyChanged(New PropertyChangedArgs(Me, String.Format("Loading calendars and schedules from database"), String.Empty, "ActionProgress"))

            Me.ReadSchedulesFromDevice()

            ' Runs only after calendars and schedules have both been read, so it is computed over
            ' the freshly loaded content. It is skipped if either read throws.
            Me.InitializeCrc32()

            'UPDATE PROGRESS BAR
            Me.OnPropertyChanged(New PropertyChangedArgs(Me, String.Format("Calendars and schedules loaded from database"), String.Empty, "ActionProgress"))

            Me.ResetSelectedObject(selectedObject)

        Catch ex As Exception
            Me.Logger.Error("An error occurred while reading data from device:", ex)
            MessageBox.Show(String.Format("Failed to read schedules and calendars from device '{0}'.", Me.Device.Name), ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)

            Me.Application.Disabled = True
        Finally
            Me.IsConnectingWithDevice = False

        End Try
    End Sub

#Region " Calendar "

    ''' <summary>
    ''' Entries of every known calendar are emptied before the request. A calendar missing from the
    ''' response therefore ends up with no entries, and an empty response leaves all of them
    ''' cleared.
    ''' </summary>
    Private Sub ReadCalendarsFromDevice()

        'CLEAR CALENDAR ENTRIES
        For Each bacnetCalendar In Me.DataManager.Calendars.Values
            bacnetCalendar.CalendarEntries.Clear()
        Next

        Dim request = New GenericGetRequest()
        request.ApiVersions = {2UI}
        request.ResourcePath = "services/bacnet/local/objects/calendars"

        Dim response = Me.Device.GetService(Of IRestCommunicationService)().SendRequest(request)

        ' An empty body means nothing to parse; the loop over calendars is skipped rather than
        ' failing in JObject.Parse.
        If response.Content.Length = 0 Then
            Return
        End If

        ReadCalendarsFromJson(response.Content)

    End Sub

    Private Sub ReadCalendarsFromJson(json As String)
        Dim rootNode As JObject = JObject.Parse(json)
        ReadCalendarsFromJsonNode(rootNode)
    End Sub

    ''' <summary>
    ''' Each top-level property name is a 1-based calendar number, and the properties are handled in
    ''' numeric order. Key "3" maps to DataManager index 2. A non-numeric key makes CInt throw,
    ''' which aborts the whole read.
    ''' </summary>
    Private Sub ReadCalendarsFromJsonNode(node As JObject)
        For Each [property] In From p In node.Properties() Order By CInt(p.Name)

            Dim calendarIndex = CInt([property].Name) - 1

            ' When a database is attached, calendars it does not know are skipped. Without a
            ' database, every key in the response is accepted.
            If Me.Database IsNot Nothing AndAlso Not Me.Database.CalendarExists(calendarIndex) Then
                Continue For
            End If

            Dim added = False
            Dim bacnetCalendar As BacnetIPCalendar = Nothing
            ' A calendar not yet in DataManager is created through AddCalendar and then fetched
            ' back. The added flag makes sure its combo-box item is appended only after its
            ' content has been read.
            If Not Me.DataManager.Calendars.TryGetValue(calendarIndex, bacnetCalendar) Then
                Me.AddCalendar(calendarIndex)
                bacnetCalendar = DirectCast(Me.DataManager.Calendars(calendarIndex), BacnetIPCalendar)
                added = True
            End If

            ReadCalendarFromJsonNode(bacnetCalendar, [property].Value)

            If added Then
                Me.Application.ComboBoxCurrentControl.Items.Add(New ComboBoxItem(Me.Application, bacnetCalendar))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Clears the calendar, then fills its name and entries from the same node.
    ''' </summary>
    Private Sub ReadCalendarFromJsonNode(calendar As BacnetIPCalendar, node As JObject)
        calendar.Clear()
        ReadCalendarNameFromJsonNode(calendar, node)
        ReadCalendarEntriesFromJsonNode(calendar, node)
    End Sub

    Private Sub ReadCalendarNameFromJsonNode(calendar As BacnetIPCalendar, node As JObject)
        Dim name As String = Nothing

        ' A missing "object-name" leaves the name as Clear left it.
        If Not JsonTools.ReadIfAvailable(node, "object-name", name) Then
            Return
        End If

        calendar.Name = name
    End Sub

    ''' <summary>
    ''' Only numeric keys under "date-list" become entries, added in numeric order, so key "2"
    ''' follows key "1" even if the JSON lists it first. Non-numeric keys are ignored. Each entry is
    ''' added to the calendar before it is filled.
    ''' </summary>
    Private Sub ReadCalendarEntriesFromJsonNode(calendar As BacnetIPCalendar, node As JObject)
        calendar.CalendarEntries.Clear()

        Dim entriesNode As JObject = Nothing

        If Not JsonTools.ReadIfAvailable(node, "date-list", entriesNode) Then
            Return
        End If

        For Each [property] In From p In entriesNode.Properties() Where Integer.TryParse(p.Name, New Integer()) Order By CInt(p.Name)

            Dim calendarEntry = New BacnetIPCalendarEntry()

            calendar.CalendarEntries.Add(calendarEntry)

            ReadCalendarEntryFromJsonNode(calendarEntry, [property].Value)

        Next

    End Sub

    Private Sub ReadCalendarEntryFromJsonNode(entry As BacnetIPCalendarEntry, node As JObject)
        ReadCalendarEntryNameFromJsonNode(entry, node)
        ReadCalendarEntryDateFromJsonNode(entry, node)
    End Sub

    Private Sub ReadCalendarEntryNameFromJsonNode(entry As BacnetIPCalendarEntry, node As JObject)
        Dim name As String = Nothing

        If Not JsonTools.ReadIfAvailable(node, "name", name) Then
            Return
        End If

        entry.Name = name
    End Sub

    ''' <summary>
    ''' The "type" field selects the entry kind: "DateRange" and "WeekAndDay" have their own cases,
    ''' and any other value, including a missing type, is read as a single date. When the matching
    ''' sub-node is absent, an empty JObject is parsed instead, so every field keeps the reader's
    ''' initial value rather than throwing.
    ''' </summary>
    Private Sub ReadCalendarEntryDateFromJsonNode(entry As BacnetIPCalendarEntry, node As JObject)

        Select Case JsonTools.Read(Of String)(node, "type")
            Case "DateRange"
                Dim dateRangeNode As JObject = Nothing
                If Not JsonTools.ReadIfAvailable(node, "date-range", dateRangeNode) Then
                    dateRangeNode = New JObject()
                End If

                entry.DataType = RecurringType.DateRange
                entry.DateRange = New BacnetIPDateRange(ReadDateRangeFromJsonNode(dateRangeNode))

            Case "WeekAndDay"
                Dim weekAndDayNode As JObject = Nothing
                If Not JsonTools.ReadIfAvailable(node, "week-and-day", weekAndDayNode) Then
                    weekAndDayNode = New JObject()
                End If

                entry.DataType = RecurringType.WeekAndDay
                entry.WeekNDay = New BacnetIPWeekAndDayInfo(ReadWeekAndDayFromJsonNode(weekAndDayNode))

            Case Else
                Dim dateNode As JObject = Nothing
                If Not JsonTools.ReadIfAvailable(node, "date", dateNode) Then
                    dateNode = New JObject()
                End If

                entry.DataType = RecurringType.Date
                entry.Date = New BacnetIPDateInfo(ReadDateFromJsonNode(dateNode))
        End Select
    End Sub

#End Region

#Region " Schedule "

    ''' <summary>
    ''' Special events and week schedules of all known schedules are emptied first. Schedules absent
    ''' from the response, or every schedule when the response is empty, are left without them.
    ''' </summary>
    Private Sub ReadSchedulesFromDevice()
        For Each bacnetSchedule In Me.DataManager.Schedules.Values
            bacnetSchedule.SpecialDayEvents.Clear()
            bacnetSchedule.WeekSchedule.Clear()
        Next

        Dim request = New GenericGetRequest()
        request.ApiVersions = {2UI}
        request.ResourcePath = "services/bacnet/local/objects/schedules"

        Dim response = Me.Device.GetService(Of IRestCommunicationService)().SendRequest(request)

        If response.Content.Length = 0 Then
            Return
        End If

        ReadSchedulesFromJson(response.Content)
    End Sub

    Private Sub ReadSchedulesFromJson(json As String)
        Dim rootNode As JObject = JObject.Parse(json)
        ReadSchedulesFromJsonNode(rootNode)
    End Sub

    ''' <summary>
    ''' Same numbering as calendars: property names are 1-based schedule numbers read in numeric
    ''' order. "1" maps to index 0. Database filtering and creating missing schedules work as they
    ''' do for calendars.
    ''' </summary>
    Private Sub ReadSchedulesFromJsonNode(node As JObject)
        For Each [property] In From p In node.Properties() Order By CInt(p.Name)

            Dim scheduleIndex = CInt([property].Name) - 1

            If Me.Database IsNot Nothing AndAlso Not Me.Database.ScheduleExists(scheduleIndex) Then
                Continue For
            End If

            Dim added = False
            Dim schedule As BacnetIPSchedule = Nothing
            If Not Me.DataManager.Schedules.TryGetValue(scheduleIndex, schedule) Then
                Me.AddSchedule(scheduleIndex)
                schedule = DirectCast(Me.DataManager.Schedules(scheduleIndex), BacnetIPSchedule)
                added = True
            End If

            ReadScheduleFromJsonNode(schedule, [property].Value)

            If added Then
                Me.Application.ComboBoxCurrentControl.Items.Add(New ComboBoxItem(Me.Application, schedule))
            End If

        Next
    End Sub

    ''' <summary>
    ''' Manual is held True while every part is read and is put back to False in Finally, even when
    ''' a part throws. The order of calls matters: the type comes first because state text and value
    ''' conversion depend on TypeCode, and state text comes before the default value because
    ''' Enum.Parse needs schedule.Type. The name is read before the special events.
    ''' </summary>
    Private Sub ReadScheduleFromJsonNode(schedule As BacnetIPSchedule, node As JObject)


        schedule.Manual = True
        Try
            schedule.Clear()
            ReadScheduleTypeFromJsonNode(schedule, node)
            ReadScheduleStateTextFromJsonNode(schedule, node)
            ReadScheduleDefaultValueFromJsonNode(schedule, node)
            ReadScheduleNameFromJsonNode(schedule, node)
            ReadScheduleEffectivePeriodFromJsonNode(schedule, node)
            ReadScheduleSpecialEventsFromJsonNode(schedule, node)
            ReadScheduleWeeklyScheduleFromJsonNode(schedule, node)
        Finally
            schedule.Manual = False
        End Try

    End Sub

    ''' <summary>
    ''' "Numeric" maps to ScheduleType.Float. Any other string, including a missing type, throws
    ''' with the 1-based schedule number, which aborts the whole device read.
    ''' </summary>
    Private Sub ReadScheduleTypeFromJsonNode(schedule As BacnetIPSchedule, node As JObject)

        Select Case JsonTools.Read(Of String)(node, "type")
            Case "Enumerated"
                schedule.TypeCode = ScheduleType.Enumerated
            Case "Boolean"
                schedule.TypeCode = ScheduleType.Boolean
            Case "Numeric"
                schedule.TypeCode = ScheduleType.Float
            Case Else
                Throw New InvalidOperationException(String.Format("Unsupported schedule type of {0} (Schedule {1})", JsonTools.Read(Of String)(node, "type"), schedule.Index + 1))
        End Select

    End Sub

    ''' <summary>
    ''' Only Boolean and Enumerated schedules carry state text. Float schedules leave schedule.Type
    ''' as Clear left it.
    ''' </summary>
    Private Sub ReadScheduleStateTextFromJsonNode(schedule As BacnetIPSchedule, node As JObject)
        Select Case schedule.TypeCode
            Case ScheduleType.Boolean
                ReadScheduleBooleanStateTextFromJsonNode(schedule, node)
            Case ScheduleType.Enumerated
                ReadScheduleEnumStateTextFromJsonNode(schedule, node)
        End Select
    End Sub

    ''' <summary>
    ''' Builds a fixed two-member list, A with value 0 and B with value 1, and copies the JSON
    ''' display names onto it. Example: {"value": true, "string": "On"} sets B's display name to
    ''' "On". A state text with an empty string keeps the blank name, and a state text without a
    ''' value throws. Nothing changes when "schedule-state-text" is missing.
    ''' </summary>
    Private Sub ReadScheduleBooleanStateTextFromJsonNode(schedule As BacnetIPSchedule, node As JObject)
        Dim stateTextUi As JArray = Nothing
        If JsonTools.ReadIfAvailable(node, "schedule-state-text", stateTextUi) Then
            Dim listUi As EnumEditorItem = New EnumEditorItem()
            listUi.Index = 0
            listUi.NumericValue = 0
            listUi.Name = "A"
            listUi.DisplayName = String.Empty
            Dim listUi2 As EnumEditorItem = New EnumEditorItem()
            listUi2.Index = 1
            listUi2.NumericValue = 1
            listUi2.Name = "B"
            listUi2.DisplayName = String.Empty
            Dim enumList As EnumEditorList = New EnumEditorList()
            enumList.Add(listUi)
            enumList.Add(listUi2)

            For Each stateTextToken As JObject In stateTextUi
                Dim displayName As String = JsonTools.Read(Of String)(stateTextToken, "string", String.Empty)
                Dim enumValue = ReadScheduleValueFromJsonNode(ScheduleType.Boolean, stateTextToken, "value", False, Nothing)

                'CONVERT JSON BOOLEAN VALUE TO BACNET VALUE EQUIVALENT
                If enumValue Is Nothing Then
                    Throw New InvalidOperationException(String.Format("Missing '{0}' state text value", displayName))
                End If

                Dim valueBoolean = Convert.ToBoolean(enumValue)

                Dim enumNumeric = If(valueBoolean, 1, 0)

                'FIND ENUM ITEM IN ENUM LIST AND COPY NAME
                If Not String.IsNullOrEmpty(displayName) Then
                    Dim enumItemUi As EnumEditorItem = enumList.FirstOrDefault(Function(i) i.NumericValue = enumNumeric)

                    If enumItemUi IsNot Nothing Then
                        enumItemUi.DisplayName = displayName
                    End If
                End If
            Next

            ' An existing enumeration type with the same members is reused. Only when none matches
            ' is a "Custom" enumeration created or updated, and the result becomes the schedule's
            ' value type.
            Dim enumType = Tool.Enum.FindExistingEnumerationType(Nothing, enumList, EnumLookupMethod.ByMembers)

            If enumType Is Nothing Then
                enumType = Tool.Enum.UpdateEnumeration("Custom", enumList, EnumLookupMethod.ByMembers)
            End If

            schedule.Type = enumType
        End If
    End Sub

    ''' <summary>
    ''' Each state text becomes one member whose Index and NumericValue both equal the JSON value.
    ''' Its name is Item1, Item2, ... in array order. The display name falls back to the number when
    ''' the string is empty, so {"value": 4} with no string gives display name "4".
    ''' </summary>
    Private Sub ReadScheduleEnumStateTextFromJsonNode(schedule As BacnetIPSchedule, node As JObject)
        Dim stateTextUi As JArray = Nothing
        If JsonTools.ReadIfAvailable(node, "schedule-state-text", stateTextUi) Then
            Dim enumList As EnumEditorList = New EnumEditorList()
            For Each stateTextToken As JObject In stateTextUi
                Dim displayName As String = JsonTools.Read(Of String)(stateTextToken, "string", String.Empty)
                Dim enumValue = ReadScheduleValueFromJsonNode(ScheduleType.Enumerated, stateTextToken, "value", False, Nothing)

                'CONVERT JSON INT VALUE TO BACNET VALUE EQUIVALENT
                If enumValue Is Nothing Then
                    Throw New InvalidOperationException(String.Format("Missing '{0}' state text value", displayName))
                End If


                Dim num As Integer = Convert.ToInt32(enumValue)
                Dim enumItemUi As New EnumEditorItem()
                enumItemUi.NumericValue = num
                enumItemUi.Index = enumItemUi.NumericValue
                enumItemUi.DisplayName = If(Not String.IsNullOrEmpty(displayName), displayName, enumItemUi.NumericValue.ToString())
                enumItemUi.Name = "Item" & (enumList.Count + 1)
                enumList.Add(enumItemUi)
            Next

            Dim enumType = Tool.Enum.FindExistingEnumerationType(Nothing, enumList, EnumLookupMethod.ByMembers)

            If enumType Is Nothing Then
                enumType = Tool.Enum.UpdateEnumeration("Custom", enumList, EnumLookupMethod.ByMembers)
            End If

            schedule.Type = enumType
        End If
    End Sub

    ''' <summary>
    ''' A null or missing "schedule-default" marks the schedule as holding a Null default with empty
    ''' strings. Otherwise Boolean and Enumerated values are turned into members of schedule.Type:
    ''' true becomes "1" and Enum.Parse returns the member numbered 1. Float values are stored as
    ''' read.
    ''' </summary>
    Private Sub ReadScheduleDefaultValueFromJsonNode(schedule As BacnetIPSchedule, node As JObject)

        Dim value = ReadScheduleValueFromJsonNode(schedule.TypeCode, node, "schedule-default", True, Nothing)

        If value Is Nothing Then
            schedule.DefaultValue = ""
            schedule.EventDefaultValue = ""
            schedule.TypeValue = ScheduleType.[Null]
            Return
        End If

        'CONVERT JSON VALUE TO ENUM NUMERIC VALUE TO STORE IN BACNET SCHEDULE FILE
        Select Case schedule.TypeCode
            Case ScheduleType.Boolean
                Dim valueBoolean = (Convert.ToBoolean(value))
                Dim enumNumeric = If(valueBoolean, 1, 0)
                value = System.Enum.Parse(schedule.Type, enumNumeric.ToString())

            Case ScheduleType.Enumerated
                Dim enumNumeric = Convert.ToInt32(value)
                value = System.Enum.Parse(schedule.Type, enumNumeric.ToString())
        End Select


        schedule.DefaultValue = value
        schedule.EventDefaultValue = value
        schedule.TypeValue = schedule.TypeCode

    End Sub

    ''' <summary>
    ''' The name is assigned with Manual switched off for that one assignment. Manual is then
    ''' restored to its earlier value, which is True when called from ReadScheduleFromJsonNode.
    ''' </summary>
    Private Sub ReadScheduleNameFromJsonNode(schedule As BacnetIPSchedule, node As JObject)
        Dim name As String = Nothing

        If Not JsonTools.ReadIfAvailable(node, "object-name", name) Then
            Return
        End If

        Dim reset = schedule.Manual
        schedule.Manual = False
        Try
            schedule.Name = name
        Finally
            schedule.Manual = reset
        End Try
    End Sub

    ''' <summary>
    ''' A missing "effective-period" is parsed as an empty node, so both dates keep the date
    ''' reader's initial field values.
    ''' </summary>
    Private Sub ReadScheduleEffectivePeriodFromJsonNode(schedule As BacnetIPSchedule, node As JObject)
        Dim effectivePeriodNode As JObject = Nothing
        If Not JsonTools.ReadIfAvailable(node, "effective-period", effectivePeriodNode) Then
            effectivePeriodNode = New JObject()
        End If

        schedule.EffectivePeriod = New BacnetIPDateRange(ReadDateRangeFromJsonNode(effectivePeriodNode))
    End Sub

    ''' <summary>
    ''' Numeric keys under "special-events" are read in numeric order. Each event is created for
    ''' this schedule and added before it is filled.
    ''' </summary>
    Private Sub ReadScheduleSpecialEventsFromJsonNode(schedule As BacnetIPSchedule, node As JObject)

        schedule.SpecialDayEvents.Clear()
        Dim specialEventsNode As JObject = Nothing

        If Not JsonTools.ReadIfAvailable(node, "special-events", specialEventsNode) Then
            Return
        End If

        For Each [property] In From p In specialEventsNode.Properties() Where Integer.TryParse(p.Name, New Integer()) Order By CInt(p.Name)

            Dim bacnetSpecialEvent = New BacnetIPSpecialEvent(schedule)

            schedule.SpecialDayEvents.Add(bacnetSpecialEvent)

            ReadSpecialEventFromJsonNode(bacnetSpecialEvent, [property].Value)
        Next

    End Sub

    ''' <summary>
    ''' A new week schedule replaces the old one only when "weekly-schedule" exists. Slots 0 to 6
    ''' map to sunday through saturday. A missing day key leaves that slot as the new week schedule
    ''' created it.
    ''' </summary>
    Private Sub ReadScheduleWeeklyScheduleFromJsonNode(schedule As BacnetIPSchedule, node As JObject)
        Dim weeklyScheduleNode As JObject = Nothing
        If JsonTools.ReadIfAvailable(node, "weekly-schedule", weeklyScheduleNode) Then
            schedule.WeekSchedule = New BacnetIPWeekSchedule(schedule)

            Dim dayNames As Dictionary(Of Integer, String) = New Dictionary(Of Integer, String)()
            dayNames.Add(0, "sunday")
            dayNames.Add(1, "monday")
            dayNames.Add(2, "tuesday")
            dayNames.Add(3, "wednesday")
            dayNames.Add(4, "thursday")
            dayNames.Add(5, "friday")
            dayNames.Add(6, "saturday")

            For index = 0 To 6
                Dim daySchedule = DirectCast(schedule.WeekSchedule.DaySchedules(index), BacnetIPDailySchedule)
                Dim dayName = dayNames(index)
                Dim dayNode As JObject = Nothing

                If JsonTools.ReadIfAvailable(weeklyScheduleNode, dayName, dayNode) Then
                    ReadDailyScheduleFromJsonNode(daySchedule, dayNode)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Converts one JSON value to the CLR type of the schedule type: Boolean, Int32 for Enumerated
    ''' and SignedInteger, UInt32 for UnsignedInteger, Single for Float. When the read yields
    ''' Nothing, defaultValue is returned. With allowNull, a JSON null gives Nothing instead of
    ''' failing. A failed conversion is rethrown naming the JSON token type and the target type.
    ''' Schedule types not listed fall through to the ArgumentException at the end.
    ''' </summary>
    Private Function ReadScheduleValueFromJsonNode(valueScheduleType As ScheduleType, node As JToken, path As String, allowNull As Boolean, defaultValue As Object) As Object


        'READ VALUE (JSON VALUES)
        Dim jsonValue = JsonTools.Read(Of JValue)(node, path)

        If jsonValue Is Nothing Then
            Return defaultValue
        End If

        Try
            'CONVERT JSON VALUE TO BACNET VALUE
            'BACNET VALUE CAN BE ENUM VALUE OR NORMAL VALUE 
            Select Case valueScheduleType
                Case ScheduleType.Boolean

                    If allowNull Then
                        Dim value = CType(jsonValue, Boolean?)
                        Return If(value.HasValue, DirectCast(value, Object), Nothing)
                    End If

                    Return CBool(jsonValue)

                Case ScheduleType.Enumerated, ScheduleType.SignedInteger

                    If allowNull Then
                        Dim int32Value = CType(jsonValue, Int32?)
                        Return If(int32Value.HasValue, DirectCast(int32Value, Object), Nothing)
                    End If

                    Return CInt(jsonValue)

                Case ScheduleType.UnsignedInteger

                    If allowNull Then
                        Dim uint32Value = CType(jsonValue, UInt32?)
                        Return If(uint32Value.HasValue, DirectCast(uint32Value, Object), Nothing)
                    End If

                    Return CUInt(jsonValue)

                Case ScheduleType.Float

                    If allowNull Then
                        Dim singleValue = CType(jsonValue, [Single]?)
                        Return If(singleValue.HasValue, DirectCast(singleValue, Object), Nothing)
                    End If

                    Return CSng(jsonValue)

            End Select
        Catch ex As Exception
            Dim typeName As String = If(allowNull, "nullable ", String.Empty)

            typeName += valueScheduleType.ToString

            Throw New InvalidOperationException(String.Format("{0} cannot be read as {1}", jsonValue.Type, typeName), ex)
        End Try


        Throw New ArgumentException(String.Format("Cannot read value for schedule of type {0}", valueScheduleType), "scheduleType")
    End Function

    ''' <summary>
    ''' The name is read before the period because ReadSpecialEventPeriodFromJsonNode copies it into
    ''' period.Name.
    ''' </summary>
    Private Sub ReadSpecialEventFromJsonNode(specialEvent As BacnetIPSpecialEvent, node As JObject)
        ReadSpecialEventNameFromJsonNode(specialEvent, node)
        ReadSpecialEventPriorityFromJsonNode(specialEvent, node)
        ReadSpecialEventPeriodFromJsonNode(specialEvent, node)
        ReadSpecialEventTransitionsFromJsonNode(specialEvent, node)
    End Sub

    Private Sub ReadSpecialEventNameFromJsonNode(specialEvent As BacnetIPSpecialEvent, node As JObject)
        Dim name As String = Nothing

        If Not JsonTools.ReadIfAvailable(node, "name", name) Then
            Return
        End If

        specialEvent.Name = name
    End Sub

    Private Sub ReadSpecialEventPriorityFromJsonNode(specialEvent As BacnetIPSpecialEvent, node As JObject)
        Dim priority As Integer

        ' The integer priority is stored as UInt32. A missing priority leaves the event's value
        ' unchanged.
        If JsonTools.ReadIfAvailable(node, "event-priority", priority) Then
            specialEvent.EventPriority = CType(priority, UInt32)
        End If
    End Sub

    ''' <summary>
    ''' A "CalendarReference" period keeps only a Calendar object identifier built from the nested
    ''' object-instance. Any other type becomes a calendar entry that starts with Any month, week
    ''' and weekday and is then filled by the calendar-entry date reader from the period node
    ''' itself, so its "type" chooses date, range or week-and-day. Without a "period" node the
    ''' event's Period is left unset.
    ''' </summary>
    Private Sub ReadSpecialEventPeriodFromJsonNode(specialEvent As BacnetIPSpecialEvent, node As JObject)
        Dim periodNode As JObject = Nothing
        If JsonTools.ReadIfAvailable(node, "period", periodNode) Then
            Dim period = New BacnetIPSpecialEventPeriod()
            If (String.Equals(JsonTools.Read(Of String)(periodNode, "type"), "CalendarReference")) Then
                Dim objectInstance As Integer = JsonTools.Read(Of Integer)(periodNode, "object-identifier.object-instance")
                Dim calendarReference = New ObjectIdentifier(ObjectType.Calendar, objectInstance)
                Dim bacnetCalendarReference = New BacnetIPCalendarReference(calendarReference)
                period.CalendarReference = bacnetCalendarReference
            Else
                Dim calendarEntry = New BacnetIPCalendarEntry(StaticMonthMenu.Any, StaticWeekMenu.Any, StaticWeekDayMenu.Any)
                period.CalendarEntry = calendarEntry
                ReadCalendarEntryDateFromJsonNode(calendarEntry, periodNode)
            End If

            period.Name = specialEvent.Name
            specialEvent.Period = period
        End If
    End Sub

    ''' <summary>
    ''' Special events and daily schedules share one transition reader. The owning schedule is
    ''' passed along so values are converted with its type.
    ''' </summary>
    Private Sub ReadSpecialEventTransitionsFromJsonNode(specialEvent As BacnetIPSpecialEvent, node As JObject)
        ReadTransitionsFromJsonNode(DirectCast(specialEvent.Schedule, BacnetIPSchedule), specialEvent.ListOfTimeValues, node)
    End Sub

    Private Sub ReadDailyScheduleFromJsonNode(dailySchedule As BacnetIPDailySchedule, node As JObject)
        ReadDailyScheduleTransitionsFromJsonNode(dailySchedule, node)
    End Sub

    Private Sub ReadDailyScheduleTransitionsFromJsonNode(dailySchedule As BacnetIPDailySchedule, node As JObject)
        ReadTransitionsFromJsonNode(DirectCast(dailySchedule.Schedule, BacnetIPSchedule), dailySchedule.DaySchedule, node)
    End Sub

    ''' <summary>
    ''' Runs only when "transitions" exists, and then clears the target list first. The DirectCast
    ''' requires the collection to really be a PowerList. Transitions are collected from numeric
    ''' keys in key order, sorted by time, and then copied to the target list with end-of-period
    ''' markers filled in.
    ''' </summary>
    Private Sub ReadTransitionsFromJsonNode(schedule As BacnetIPSchedule, transitions As ObjectPropertyCollection(Of Braretix.Network.Data.Bacnet.TimeValue), node As JObject)
        Dim transitionsNode As JObject = Nothing
        If JsonTools.ReadIfAvailable(node, "transitions", transitionsNode) Then
            DirectCast(transitions, PowerList(Of Braretix.Network.Data.Bacnet.TimeValue)).Clear()

            'LIST WITH ALL TRANSITIONS
            Dim transitionList As New List(Of BacnetIPTimeValue)

            'READ ALL TRANSITIONS FROM JSON
            For Each [property] In From p In transitionsNode.Properties() Where Integer.TryParse(p.Name, New Integer()) Order By CInt(p.Name)
                Dim transition As New BacnetIPTimeValue(schedule)
                ReadTransitionFromJsonNode(transition, [property].Value)
                transitionList.Add(transition)
            Next

            'SORT ALL TRANSITIONS BY TIME
            ' (BECAUSE TRANSITIONS PER DAY ARE NOT ALWAY IN CHRONOLOGICAL ORDER)
            transitionList.Sort(
                Function(t1, t2)
                    ' Compares hour, then minute. Seconds are not compared because the time reader
                    ' always sets them to zero. At the same minute an end-of-period entry sorts
                    ' before a value entry. List.Sort is not stable, so entries that compare equal
                    ' may not keep their JSON order.
                    If t1.Time.Hour < t2.Time.Hour Then Return -1
                    If t1.Time.Hour > t2.Time.Hour Then Return 1

                    If t1.Time.Minute < t2.Time.Minute Then Return -1
                    If t1.Time.Minute > t2.Time.Minute Then Return 1

                    If t1.EndOfPeriod AndAlso t2.EndOfPeriod = False Then
                        Return -1
                    End If

                    If t1.EndOfPeriod = False AndAlso t2.EndOfPeriod Then
                        Return 1
                    End If

                    Return 0 'TRANSITIONS WITH SAME TIME CAN DIFFER IN VALUE !
                End Function)

            'IN BACNET TRANSITION ARE DEFINED BY "EndOfPeriod"
            'IN THE JSON FORMAT ARE EOF OPTIONAL, ONLY "PeriodStartValue" ARE DEFINED
            'INSERT "EndOfPeriod" FOR INTERMEDIATE TRANSITIONS
            Dim previousTransition As BacnetIPTimeValue = Nothing

            ' Null (end-of-period) entries are dropped when nothing is open before them: first in
            ' the list, right after another end marker, or at 00:00. When a value follows another
            ' value, an end marker at the new time is inserted first. Example: 08:00=1, 12:00=2,
            ' 18:00=null gives 08:00=1, 12:00 end, 12:00=2, 18:00 end.
            For Each transition In transitionList

                If transition.EndOfPeriod Then

                    If previousTransition Is Nothing OrElse previousTransition.EndOfPeriod Then
                        Continue For
                    End If

                    If transition.Time.Hour = 0 AndAlso transition.Time.Minute = 0 Then
                        Continue For
                    End If
                Else

                    If previousTransition IsNot Nothing AndAlso Not previousTransition.EndOfPeriod Then
                        Dim endTimeValue = New BacnetIPTimeValue(schedule)
                        endTimeValue.EndOfPeriod = True
                        endTimeValue.Value = String.Empty
                        endTimeValue.Index = ScheduleType.[Null]
                        endTimeValue.Time = New BacnetIPTimeInfo(transition.Time.Hour, transition.Time.Minute, 0, 0)
                        transitions.Add(endTimeValue)
                    End If
                End If

                transitions.Add(transition)

                previousTransition = transition
            Next
        End If
    End Sub

    ''' <summary>
    ''' The time is read before the value, and EndOfPeriod is set last because it depends on the
    ''' Index that the value reader sets. A null or missing value yields an end-of-period
    ''' transition.
    ''' </summary>
    Private Sub ReadTransitionFromJsonNode(transition As BacnetIPTimeValue, node As JObject)
        ReadTransitionTimeFromJsonNode(transition, node)
        ReadTransitionValueFromJsonNode(transition, node)
        transition.EndOfPeriod = transition.Index = ScheduleType.[Null]
    End Sub

    ''' <summary>
    ''' Accepts H:MM or HH:MM with hours 0 to 23 and minutes 00 to 59, anchored at the start only,
    ''' so "7:30" and "23:59:00" both pass, while "24:00" or "7:5" throws JSonReadException. A
    ''' missing "time" leaves the transition's Time as it was created.
    ''' </summary>
    Private Sub ReadTransitionTimeFromJsonNode(transition As BacnetIPTimeValue, node As JObject)
        Dim timeString As String = Nothing

        If Not JsonTools.ReadIfAvailable(node, "time", timeString) Then
            Return
        End If

        Dim hour = 0
        Dim minute = 0
        Dim timePattern = "^(?<Hour>\d|(?:[0-1]\d)|(?:[2][0-3])):(?<Minute>[0-5]\d)"
        Dim timeMatch = Regex.Match(timeString, timePattern)

        If Not timeMatch.Success Then
            Throw New JSonReadException(node, "time", String.Format("Unsupported time format: {0}", timeString))
        End If

        hour = CInt(timeMatch.Groups("Hour").Value)
        minute = CInt(timeMatch.Groups("Minute").Value)

        transition.Time = New BacnetIPTimeInfo(hour, minute, 0, 0)
    End Sub

    ''' <summary>
    ''' Same conversion as the schedule default: null means an empty value with Null index. Boolean
    ''' and Enumerated values become members of the schedule's enumeration through Enum.Parse, so
    ''' schedule.Type must already be set.
    ''' </summary>
    Private Sub ReadTransitionValueFromJsonNode(transition As BacnetIPTimeValue, node As JObject)

        Dim value = ReadScheduleValueFromJsonNode(transition.Schedule.TypeCode, node, "value", True, Nothing)
        If value Is Nothing Then
            transition.Value = String.Empty
            transition.Index = ScheduleType.[Null]
            Return
        End If


        Select Case transition.Schedule.TypeCode
            Case ScheduleType.Boolean
                Dim valueBoolean = (Convert.ToBoolean(value))
                Dim enumNumeric = If(valueBoolean, 1, 0)
                value = System.Enum.Parse(transition.Schedule.Type, enumNumeric.ToString())

            Case ScheduleType.Enumerated
                Dim enumNumeric = Convert.ToInt32(value)
                value = System.Enum.Parse(transition.Schedule.Type, enumNumeric.ToString())
        End Select

        transition.Value = value
        transition.Index = transition.Schedule.TypeCode

    End Sub

    ''' <summary>
    ''' Each of year, month, day-of-month and day-of-week starts at 255 and is replaced only by a
    ''' non-null JSON integer. Example: a node with just "month": 5 gives year 255, month 5, day
    ''' 255, weekday 255. The day-of-week number is cast to DayOfWeek without range checking.
    ''' </summary>
    Private Function ReadDateFromJsonNode(node As JObject) As Braretix.Network.Data.Bacnet.DateInfo
        Dim year = 255
        Dim ymonth = 255
        Dim dayOfMonth = 255
        Dim weekDay = CType(255, DayOfWeek)

        Dim yearValue As Integer?
        If JsonTools.ReadIfAvailable(node, "year", yearValue) AndAlso yearValue.HasValue Then
            year = yearValue
        End If

        Dim monthValue As Integer?
        If JsonTools.ReadIfAvailable(node, "month", monthValue) AndAlso monthValue.HasValue Then
            ymonth = monthValue
        End If

        Dim dayOfMonthValue As Integer?
        If JsonTools.ReadIfAvailable(node, "day-of-month", dayOfMonthValue) AndAlso dayOfMonthValue.HasValue Then
            dayOfMonth = dayOfMonthValue
        End If


        Dim dayOfWeekValue As Integer?
        If JsonTools.ReadIfAvailable(node, "day-of-week", dayOfWeekValue) AndAlso dayOfWeekValue.HasValue Then
            weekDay = CType(dayOfWeekValue, DayOfWeek)
        End If

        Return New Braretix.Network.Data.Bacnet.DateInfo(year, ymonth, dayOfMonth, weekDay)
    End Function

    ''' <summary>
    ''' A missing start or end node is parsed as an empty node, so that date keeps all four fields
    ''' at 255.
    ''' </summary>
    Private Function ReadDateRangeFromJsonNode(node As JObject) As Braretix.Network.Data.Bacnet.DateRange
        Dim startDateNode As JObject = Nothing
        If Not JsonTools.ReadIfAvailable(node, "start-date", startDateNode) Then
            startDateNode = New JObject()
        End If

        Dim endDateNode As JObject = Nothing
        If Not JsonTools.ReadIfAvailable(node, "end-date", endDateNode) Then
            endDateNode = New JObject()
        End If


        Dim startDate = ReadDateFromJsonNode(startDateNode)
        Dim endDate = ReadDateFromJsonNode(endDateNode)

        Dim range = New Braretix.Network.Data.Bacnet.DateRange() With {
        .StartDate = startDate,
        .EndDate = endDate
    }

        Return range
    End Function

    ''' <summary>
    ''' Same pattern as the date reader: month, week-of-month and day-of-week start at 255 and each
    ''' is overwritten only by a non-null JSON integer, cast to its enum without checking.
    ''' </summary>
    Private Function ReadWeekAndDayFromJsonNode(node As JObject) As WeekAndDay
        Dim month As WeekAndDayMonth = CType(255, WeekAndDayMonth)
        Dim week As WeekAndDayWeek = CType(255, WeekAndDayWeek)
        Dim weekDay = CType(255, BacnetDayOfWeek)

        Dim monthValue As Integer?
        If JsonTools.ReadIfAvailable(node, "month", monthValue) AndAlso monthValue.HasValue Then
            month = CType(monthValue, WeekAndDayMonth)
        End If

        Dim dayWeekValue As Integer?
        If JsonTools.ReadIfAvailable(node, "week-of-month", dayWeekValue) AndAlso dayWeekValue.HasValue Then
            week = CType(dayWeekValue, WeekAndDayWeek)
        End If

        Dim dayOfWeekValue As Integer?
        If JsonTools.ReadIfAvailable(node, "day-of-week", dayOfWeekValue) AndAlso dayOfWeekValue.HasValue Then
            weekDay = CType(dayOfWeekValue, BacnetDayOfWeek)
        End If

        Dim result = New WeekAndDay() With {
        .Month = month,
        .Week = week,
        .DayOfWeek = weekDay
    }

        Return result
    End Function

    ''' <summary>
    ''' Saves one calendar; the progress text uses the 1-based number, so index 0 is reported as
    ''' "Calendar 1".
    ''' </summary>
    Protected Overrides Sub SaveCalendarToDevice(calendar As Model.Data.Calendar)

        WriteCalendarToDevice(DirectCast(calendar, BacnetIPCalendar))

        'SET PROGRESS TEXT
        Me.OnPropertyChanged(New PropertyChangedArgs(Me, String.Format("Calendar {0} saved to device", calendar.Index + 1), String.Empty, "ActionProgress"))

    End Sub

    Protected Overrides Sub SaveScheduleToDevice(schedule As Model.Data.Schedule)

        WriteScheduleConfigurationToDevice(DirectCast(schedule, BacnetIPSchedule))

        'SET PROGRESS TEXT
        Me.OnPropertyChanged(New PropertyChangedArgs(Me, String.Format("Schedule {0} saved to device", schedule.Index + 1), String.Empty, "ActionProgress"))

    End Sub

    ''' <summary>
    ''' Writes all calendars, then all schedules, each as its own request, and reports progress
    ''' after every one. The main control is disabled and the wait cursor shown during the loop.
    ''' Finally re-enables the control and restores the earlier cursor even if a write throws
    ''' partway, so objects written before the failure stay written.
    ''' </summary>
    Protected Overrides Sub WriteAllDataToDevice()
        Dim previousCursor = Windows.Forms.Cursor.Current
        Windows.Forms.Cursor.Current = Cursors.WaitCursor

        Try
            Me.Application.MainControl.Enabled = False

            Logger.Info("Sending data to device.")

            Me.OnPropertyChanged(New PropertyChangedArgs(Me, String.Format("Sending calendars and schedules to device {0}", Me.Device.Name), String.Empty, "ActionProgress"))

            Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            For Each calendar As BacnetIPCalendar In Me.DataManager.Calendars.Values
                WriteCalendarToDevice(DirectCast(calendar, BacnetIPCalendar))
                Me.OnPropertyChanged(New PropertyChangedArgs(Me, String.Format("Sent calendar '{0}' to device {1}", calendar.Name, Me.Device.Name), String.Empty, "ActionProgress"))
            Next

            For Each schedule As BacnetIPSchedule In Me.DataManager.Schedules.Values
                WriteScheduleConfigurationToDevice(DirectCast(schedule, BacnetIPSchedule))
                Me.OnPropertyChanged(New PropertyChangedArgs(Me, String.Format("Sent schedule '{0}' to device {1}", schedule.Name, Me.Device.Name), String.Empty, "ActionProgress"))
            Next

            Logger.Info("Saved data to device.")

        Finally
            Me.Application.MainControl.Enabled = True
            Windows.Forms.Cursor.Current = previousCursor
        End Try
    End Sub

    ''' <summary>
    ''' Posts the calendar's configuration body to the shared write path using API version 2.
    ''' </summary>
    Private Sub WriteCalendarToDevice(calendar As BacnetIPCalendar)
        Dim request = New GenericJsonBodyPostRequest()
        request.ApiVersions = {2UI}
        request.ResourcePath = "services/gfx/configuration/write"
        request.BodyJson = CreateCalendarConfigurationWriteRequestBody(calendar)

        Me.Device.GetService(Of IRestCommunicationService)().SendRequest(request)
    End Sub

    Private Sub WriteScheduleConfigurationToDevice(schedule As BacnetIPSchedule)
        Dim request = New GenericJsonBodyPostRequest()
        request.ApiVersions = {2UI}
        request.ResourcePath = "services/gfx/configuration/write"
        request.BodyJson = CreateScheduleConfigurationWriteRequestBody(schedule)

        Me.Device.GetService(Of IRestCommunicationService)().SendRequest(request)
    End Sub

    ''' <summary>
    ''' Example for index 2: number 3, key "calendar-3", the BACnet reference url ends in
    ''' calendars/3, and the runtime reference url ends in calendars/2, since the runtime path uses
    ''' the 0-based index. The runtime reference's body only carries the path of the BACnet object.
    ''' </summary>
    Private Function CreateCalendarConfigurationWriteRequestBody(calendar As BacnetIPCalendar) As String
        Dim calendarIndex = calendar.Index + 1

        Dim jsonKey = String.Format("calendar-{0}", calendarIndex)

        Dim objectIdentifier As JObject = New JObject()
        objectIdentifier.Add("object-instance", calendarIndex)
        objectIdentifier.Add("object-type", "Calendar")

        Dim body = New JObject()
        ' WriteToJsonNode fills the body first. JObject.Add throws if the body already has
        ' "object-name" or "object-identifier", so WriteToJsonNode must not write those keys.
        calendar.WriteToJsonNode(body)
        body.Add("object-name", calendar.Name)
        body.Add("object-identifier", objectIdentifier)

        Dim calendarFileReference As JObject = New JObject()
        calendarFileReference.Add("url", String.Format("/services/bacnet/local/objects/calendars/{0}", calendarIndex))
        calendarFileReference.Add("body", body)

        Dim runtimeDatasourcePatch As JObject = New JObject()
        runtimeDatasourcePatch.Add("path", String.Format("/services/bacnet/local/objects/calendars/{0}", calendarIndex))

        Dim datasourceFileReference As JObject = New JObject()
        datasourceFileReference.Add("url", String.Format("/services/gfx/runtime/objects/calendars/{0}", calendarIndex - 1))
        datasourceFileReference.Add("body", runtimeDatasourcePatch)

        Dim references As JArray = New JArray()
        references.Add(calendarFileReference)
        references.Add(datasourceFileReference)

        Dim root As JObject = New JObject()
        root.Add("key", jsonKey)
        root.Add("references", references)

        Return root.ToString()

    End Function

    ''' <summary>
    ''' Built the same way as the calendar body: the key and the BACnet url use the 1-based number,
    ''' and the runtime url uses the 0-based index, so index 0 gives key "schedule-1", schedules/1
    ''' and runtime schedules/0.
    ''' </summary>
    Private Function CreateScheduleConfigurationWriteRequestBody(schedule As BacnetIPSchedule) As String
        Dim scheduleIndex = schedule.Index + 1

        Dim jsonKey = String.Format("schedule-{0}", scheduleIndex)

        Dim objectIdentifier As JObject = New JObject()
        objectIdentifier.Add("object-instance", scheduleIndex)
        objectIdentifier.Add("object-type", "Schedule")

        Dim body = New JObject()
        schedule.WriteToJsonNode(body)
        body.Add("object-name", schedule.Name)
        body.Add("object-identifier", objectIdentifier)

        Dim calendarFileReference As JObject = New JObject()
        calendarFileReference.Add("url", String.Format("/services/bacnet/local/objects/schedules/{0}", scheduleIndex))
        calendarFileReference.Add("body", body)

        Dim runtimeDatasourcePatch As JObject = New JObject()
        runtimeDatasourcePatch.Add("path", String.Format("/services/bacnet/local/objects/schedules/{0}", scheduleIndex))

        Dim datasourceFileReference As JObject = New JObject()
        datasourceFileReference.Add("url", String.Format("/services/gfx/runtime/objects/schedules/{0}", scheduleIndex - 1))
        datasourceFileReference.Add("body", runtimeDatasourcePatch)

        Dim references As JArray = New JArray()
        references.Add(calendarFileReference)
        references.Add(datasourceFileReference)

        Dim root As JObject = New JObject()
        root.Add("key", jsonKey)
        root.Add("references", references)

        Return root.ToString()

    End Function

    ''' <summary>
    ''' Enumerations only arrive as part of schedule state text on this platform, so reading them on
    ''' their own always throws.
    ''' </summary>
    Protected Overrides Sub ReadEnumerations(service As IBacnetService)
        Throw New InvalidOperationException("Enumerations cannot be read on their own on this platform.")
    End Sub

    ''' <summary>
    ''' Writing enumerations on their own always throws on this platform.
    ''' </summary>
    Protected Overrides Sub WriteEnumerations()
        Throw New InvalidOperationException("Enumerations cannot be written on their own on this platform.")
    End Sub

#End Region

End Class
End Namespace
