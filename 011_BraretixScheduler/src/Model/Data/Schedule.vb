' Holds one schedule of a scheduler image and moves it between three forms: a fixed-size binary
' block, an XML element, and the in-memory model of effective period, week schedule, special
' events and default value. WriteData and ReadData map the block at fixed offsets, with the type
' byte and the four-byte little-endian default value placed by the shared SchedulerDimension.
' WriteXml, ReadXml, ToXml and LoadXml do the same for XML, and CalculateCrc32 hashes both forms.
' Property setters go through OnPropertyChanging, which raises PropertyChanged unless Manual is
' True, so the readers set Manual while they run and reset it in Finally. TypeCode, Type,
' TypeValue and DefaultValue are coupled, so changing one through its setter can rewrite the
' others.
Imports Braretix.Scheduler.Model.Enums
Imports Braretix.Scheduler.Model.Events
Imports Braretix.Scheduler.Tool
Imports Braretix.Scheduler.Utils
Imports Braretix.Scheduler.UI.Enums
Imports Braretix.Scheduler.UI

Namespace Model.Data
    ''' <summary>
    ''' Abstract base. Derived classes supply GetDefaultType, which Clear, ReadXml and ReadData fall
    ''' back to when no usable type code is present.
    ''' </summary>
    <Type(GetType(Bacnet.BacnetSchedule), GetType(Lon.LonSchedule), GetType(IP.BacnetIPSchedule))>
    Public MustInherit Class Schedule
        Implements ISchedulerBinaryObject
#Region "Fields"
        Protected Property Logger As NLog.Logger = NLog.LogManager.GetLogger(LoggerNameProvider.Model)   'The logger to log the message
        ''' <summary>
        ''' The byte offsets below are relative to the offset passed to WriteData and ReadData; the
        ''' effective period sits at the very start of the block.
        ''' </summary>
        Friend Const EffectivePeriodOffset As Integer = 0
        Friend Const WeekScheduleOffset As Integer = 8                                      'Offset in bytes where the week schedule starts
        ''' <summary>
        ''' Special events follow as consecutive 65-byte slots from here, so slot n starts at offset
        ''' + 386 + 65 * n; for example, the third slot (n = 2) begins at offset + 516.
        ''' </summary>
        Friend Const SpecialDayEventsOffset As Integer = 386                                'Offset in bytes where the special events start
        Friend Const TypeLength As Integer = 1
        Friend Const DefaultValueLength As Integer = 4
        ''' <summary>
        ''' Used both as the XML root element name in ToXml and LoadXml and as the prefix of default
        ''' names such as "Schedule 1".
        ''' </summary>
        Friend Const ScheduleKey As String = "Schedule"
#End Region

#Region "Properties"
        'Property to manage if the schedule must be in manual mode and should not change
        Public Property Manual As Boolean
            Get
                ' While True, OnPropertyChanging raises no PropertyChanged event; ReadData,
                ' ReadXml and LoadXml set it for the duration of bulk updates.
                Return m_Manual
            End Get
            Set(value As Boolean)
                m_Manual = value
            End Set
        End Property

        'Global property to know the default type to infer when reading Enumeration from binary
        Public Shared Property DefaultScheduleTypeIndex As ScheduleType
            Get
                ' Shared across all instances and initially Enumerated. IsDataNull compares each
                ' schedule's TypeCode and Type against it to decide whether the schedule still
                ' holds only defaults.
                Return m_DefaultScheduleType
            End Get
            Protected Set(value As ScheduleType)
                m_DefaultScheduleType = value
            End Set
        End Property

        ''' <summary>
        ''' This property is used to refer to an event default value
        ''' </summary>
        ''' <value>The event default value object.</value>
        ''' <remarks></remarks>
        Public Property EventDefaultValue As Object
            Get
                Return m_EventDefaultValue
            End Get
            Set(value As Object)
                ' Setters of this form do not assign the backing field themselves; they pass the
                ' field's current value, the new value and the property name to
                ' OnPropertyChanging.
                Me.OnPropertyChanging(m_EventDefaultValue, value, "EventDefaultValue")
            End Set
        End Property

        'Scheduler macro version 3 crc32 value
        Public Property XmlCrc32 As Byte() Implements ISchedulerBinaryObject.XmlCrc32
            Get
                ' Filled by CalculateCrc32 from the XML produced by ToXml(False).
                Return m_XmlCrc32
            End Get
            Protected Set(value As Byte())
                m_XmlCrc32 = value
            End Set
        End Property

        'Scheduler macro version 2 crc32 value
        Public Property BinaryCrc32 As Byte() Implements ISchedulerBinaryObject.BinaryCrc32
            Get
                ' Filled by CalculateCrc32 from the binary image produced by GetBuffer.
                Return m_BinaryCrc32
            End Get
            Protected Set(value As Byte())
                m_BinaryCrc32 = value
            End Set
        End Property

        'Name of the schedule
        Public Property Name As String
            Get
                Return m_Name
            End Get
            Set(value As String)
                Me.OnPropertyChanging(m_Name, value, "Name")
            End Set
        End Property

        'Boolean flag if the schedule has been modified in order to prepare the UI
        Public Property Modified As Boolean
            Get
                Return m_Modified
            End Get
            Set(value As Boolean)
                m_Modified = value
            End Set
        End Property

        Public Property EventAgentKey As String
            Get
                Return m_EventAgentKey
            End Get
            Set(value As String)
                ' When the key is unchanged (OnPropertyChanging returns False) and not empty,
                ' PropertyChanged is still raised with the same value as old and new, so setting
                ' the same key again still notifies listeners. This extra event is raised
                ' regardless of Manual.
                If Not Me.OnPropertyChanging(m_EventAgentKey, value, "EventAgentKey") AndAlso Not String.IsNullOrEmpty(value) Then
                    RaiseEvent PropertyChanged(Me, New PropertyChangedArgs(Me, value, value, "EventAgentKey"))
                End If
            End Set
        End Property

        Public Property DatabaseLoaded As Boolean
            Get
                Return m_DatabaseLoaded
            End Get
            Set(value As Boolean)
                ' Set to True by ReadXml after a complete load.
                Me.OnPropertyChanging(m_DatabaseLoaded, value, "DatabaseLoaded")
            End Set
        End Property

        Public Property FlashLoaded As Boolean
            Get
                Return m_FlashLoaded
            End Get
            Protected Set(value As Boolean)
                ' Set to True by ReadData once the binary block has been read without an
                ' exception.
                Me.OnPropertyChanging(m_FlashLoaded, value, "FlashLoaded")
            End Set
        End Property

        Private ReadOnly Property Values As List(Of EnumEditorItem)
            Get
                Return m_Values
            End Get
        End Property

        <Link(GetType(ScheduleType))>
        Public Property TypeValue() As ScheduleType
            Get
                ' Marks whether the schedule has a default value: Null means none, otherwise
                ' SetValue and ReadData set it equal to TypeCode.
                Return m_TypeValue
            End Get
            Set(value As ScheduleType)
                Me.OnPropertyChanging(m_TypeValue, value, "TypeValue")
                ' Switching to Null stores a non-empty default value in m_DefaultValuebackup
                ' before clearing it, so it can come back later; for example, DefaultValue 5
                ' becomes "" and 5 is kept in the backup.
                If value = ScheduleType.Null Then
                    If Not String.IsNullOrEmpty(Me.DefaultValue) Then
                        Me.m_DefaultValuebackup = Me.DefaultValue
                    End If
                    Me.DefaultValue = ""

                ElseIf String.IsNullOrEmpty(Me.DefaultValue) OrElse Not value.Equals(Tool.Convert.EditorToModel(Tool.Convert.SystemTypeToEditType(Me.DefaultValue.GetType()))) Then
                    If Not String.IsNullOrEmpty(Me.m_DefaultValuebackup) AndAlso
                            value.Equals(Tool.Convert.EditorToModel(Tool.Convert.SystemTypeToEditType(Me.m_DefaultValuebackup.GetType()))) Then
                        Me.DefaultValue = Me.m_DefaultValuebackup
                    Else
                        Me.DefaultValue = Tool.Convert.GetDefaultValueByType(value, Me.Type)
                    End If
                End If
            End Set
        End Property

        Public Property Type As Type
            Get
                ' The .NET type used to convert default and event values; for Boolean and
                ' Enumerated schedules it can be an enum type rather than the plain system type.
                Return m_Type
            End Get
            Set(value As Type)
                Me.OnPropertyChanging(m_Type, value, "Type")
            End Set
        End Property

        Public Property Index As Integer Implements ISchedulerBinaryObject.Index
            Get
                ' Index 255 makes IsValidData fail, and ReadXml takes the index from the XML only
                ' when this value is negative.
                Return m_Index
            End Get
            Set(value As Integer)
                Me.OnPropertyChanging(m_Index, value, "Index")
            End Set
        End Property

        Public ReadOnly Property ObjectType As ControlType Implements ISchedulerBinaryObject.ObjectType
            Get
                Return ControlType.ScheduleType
            End Get
        End Property

        Public Property Version As Long
            Get
                ' Incremented by WriteXml when withVersion is True, and raised by ReadXml to the
                ' larger of the stored and the XML value.
                Return m_Version
            End Get
            Set(value As Long)
                Me.OnPropertyChanging(m_Version, value, "Version")
            End Set
        End Property

        Public Overridable Property EffectivePeriod As DateRange
            Get
                ' Created lazily as a range whose six day, month and year parts are all Any, so
                ' reads through this property never return Nothing; Clear sets the field to
                ' Nothing and the next read rebuilds it.
                If m_EffectivePeriod Is Nothing Then
                    m_EffectivePeriod = DataManager.Instance.GetObjectInstance(Of DateRange)({StaticDayMenu.Any, StaticMonthMenu.Any, StaticYearMenu.Any, StaticDayMenu.Any, StaticMonthMenu.Any, StaticYearMenu.Any})
                End If
                Return m_EffectivePeriod
            End Get
            Set(value As DateRange)
                Me.OnPropertyChanging(m_EffectivePeriod, value, "EffectivePeriod")
            End Set
        End Property

        Public Overridable Property WeekSchedule As WeekSchedule
            Get
                Return m_WeekSchedule
            End Get
            Set(value As WeekSchedule)
                Me.OnPropertyChanging(m_WeekSchedule, value, "WeekSchedule")
            End Set
        End Property

        Public Property SpecialDayEvents As List(Of SpecialEvent)
            Get
                ' The field starts as an empty list, and only the Friend setter can replace it.
                Return m_SpecialDayEnts
            End Get
            Friend Set(value As List(Of SpecialEvent))
                m_SpecialDayEnts = value
            End Set
        End Property

        Public Property TypeCode As ScheduleType
            Get
                ' The value type of the schedule, written as the type byte; TypeValue differs from
                ' it by being Null when there is no default value.
                Return m_TypeCode
            End Get
            Set(value As ScheduleType)
                ' The type is reconciled when the code actually changed or when no Type has been
                ' set yet; the branch is taken on the stored m_TypeCode.
                If Me.OnPropertyChanging(m_TypeCode, value, "TypeCode") OrElse Me.Type Is Nothing Then
                    Select Case m_TypeCode
                        Case ScheduleType.Null
                        Case ScheduleType.Boolean
                            ' A Boolean schedule keeps an existing boolean-style enum type. Only
                            ' otherwise is it reset to the plain system type, which also clears
                            ' EventAgentKey.
                            If Not (Me.Type IsNot Nothing AndAlso Me.Type.IsEnum AndAlso Tool.[Enum].IsBooleanEnum(Me.Type)) Then
                                Me.Type = Tool.Convert.GetSystemType(value)
                                Me.EventAgentKey = String.Empty
                            End If
                        Case ScheduleType.Enumerated
                            ' An Enumerated schedule keeps any enum type it already has, so a
                            ' custom enumeration survives re-setting the code.
                            If Me.Type Is Nothing OrElse Not Me.Type.IsEnum Then
                                Me.Type = Tool.Convert.GetSystemType(value)
                                Me.EventAgentKey = String.Empty
                            End If
                        Case Else
                            ' Every other code gets its system type, and the event agent binding
                            ' is dropped.
                            Me.Type = Tool.Convert.GetSystemType(value)
                            Me.EventAgentKey = String.Empty
                    End Select
                End If
            End Set
        End Property

        <Link("DefaultValue")>
        Public Overridable Property DefaultValue As Object
            Get
                Return m_DefaultValue
            End Get
            Set(value As Object)
                Me.OnPropertyChanging(m_DefaultValue, value, "DefaultValue")
            End Set
        End Property

        Public ReadOnly Property Length As Integer Implements ISchedulerBinaryObject.Length
            Get
                ' Comes from the shared SchedulerDimension, so all schedules use one block size
                ' for GetBuffer and IsArrayCompatible.
                Return DataManager.Instance.SchedulerDimension.ScheduleLength
            End Get
        End Property
#End Region


#Region "Constructor"
        ''' <summary>
        ''' Builds a schedule whose visible default value is empty and whose TypeValue is Null. The
        ''' supplied default value is converted and kept only as the backup, so a later TypeValue
        ''' matching its type restores it.
        ''' </summary>
        Public Sub New(value As ScheduleType, defaultvalue As Object, index As Integer)
            Me.Index = index
            Me.Name = Me.GetDefaultName(Me.Index)

            'Initializes the enum type
            Me.TypeCode = value
            ' Type is taken from the supplied default value when it is a suitable enum; for
            ' example, an enum default for an Enumerated schedule makes that enum the Type, while
            ' Nothing falls back to the enum registered as "Occupancy".
            Select Case Me.TypeCode
                Case ScheduleType.Boolean
                    If defaultvalue IsNot Nothing AndAlso defaultvalue.GetType().IsEnum AndAlso Tool.[Enum].IsBooleanEnum(defaultvalue.GetType()) Then
                        Me.Type = defaultvalue.GetType()
                    Else
                        Me.Type = Tool.[Enum].Item("Boolean")
                    End If
                Case ScheduleType.Enumerated
                    If defaultvalue IsNot Nothing AndAlso defaultvalue.GetType().IsEnum Then
                        Me.Type = defaultvalue.GetType()
                    Else
                        Me.Type = Tool.[Enum].Item("Occupancy")
                    End If
                Case Else
                    Me.Type = Tool.Convert.GetSystemType(value)
            End Select
            Me.DefaultValue = ""
            Me.TypeValue = ScheduleType.Null
            ' Converting to Type here lets the type match in the TypeValue setter succeed later.
            Me.m_DefaultValuebackup = Tool.Convert.ToValue(value, defaultvalue, Me.Type)
        End Sub

#End Region

#Region "Public Methods"

#Region "PropertyChanged"
        ''' <summary>
        ''' Raised by OnPropertyChanging unless Manual is set, and directly by OnPropertyChanged and
        ''' the EventAgentKey setter.
        ''' </summary>
        Public Event PropertyChanged(sender As Object, e As PropertyChangedArgs)
#End Region

        Public Function IsValidData() As Boolean Implements ISchedulerBinaryObject.IsValidData
            ' Index 255 is never valid, whatever the content. Otherwise validity needs a present,
            ' valid week schedule, a present special event list and a valid effective period.
            If (Me.m_Index = 255) Then Return False
            Return ((Me.WeekSchedule IsNot Nothing) AndAlso (Me.WeekSchedule.IsValidData()) _
                AndAlso (Me.SpecialDayEvents IsNot Nothing) AndAlso (Me.EffectivePeriod.IsValidData()))
        End Function

        ''' <summary>
        ''' Type code used when none can be taken from binary or XML data; each derived schedule
        ''' defines its own.
        ''' </summary>
        Protected MustOverride Function GetDefaultType() As ScheduleType

        Public Sub WriteXml(writer As Xml.XmlWriter, name As String) Implements ISchedulerBinaryObject.WriteXml
            ' Writes without the Date and Version attributes and without incrementing Version.
            WriteXml(writer, name, False)
        End Sub

        ''' <summary>
        ''' This method generates a string byte array that contains the current object data
        ''' </summary>
        ''' <returns>The byte array that represents the current object.</returns>
        ''' <remarks></remarks>
        Public Function GetBuffer() As Byte() Implements ISchedulerBinaryObject.GetBuffer
            ' Bytes that WriteData does not write keep the fill value 255, for example special
            ' event slots holding invalid events.
            Dim buffer() As Byte = Tool.Array.GetArrayInitializedByValue(Of Byte)(Me.Length, 255)
            Me.WriteData(buffer, 0)
            Return buffer
        End Function


        ''' <summary>
        ''' This method reads the data of the current object data and generates the associated data in the binary array with the specified offset
        ''' </summary>
        ''' <param name="value">The byte array to fill.</param>
        ''' <param name="offset">The offset of the starting position in the binary array where the data are wrote.</param>
        ''' <remarks></remarks>
        Public Overridable Sub WriteData(ByRef value() As Byte, offset As Integer) Implements ISchedulerBinaryObject.WriteData
            ' Writes the effective period, the week schedule, up to MaxNumberOfScheduleSpecialDays
            ' special events, and the type byte plus four-byte default value at offset. The array
            ' must already hold Length + offset bytes, which IsArrayCompatible checks.
            If Me.Logger.IsDebugEnabled Then Me.Logger.Debug("The schedule {0} writes data to binary array with the offset {1}.", Me.Index, offset)
            Dim isnull As Boolean = True
            ' An invalid effective period is not written, leaving whatever bytes the buffer
            ' already held there.
            If (Me.EffectivePeriod.IsValidData()) Then
                Me.EffectivePeriod.WriteData(value, offset + Schedule.EffectivePeriodOffset)
                isnull = False
            End If

            Me.WeekSchedule.WriteData(value, offset + Schedule.WeekScheduleOffset)
            isnull = isnull AndAlso Me.WeekSchedule.IsNull()

            Dim startoffset As Integer = Schedule.SpecialDayEventsOffset + offset
            Dim eventIndex As Integer = 0
            ' Invalid events are skipped but still use up their 65-byte slot, so events keep their
            ' list position; for example, with the second event invalid, the third is still
            ' written at offset + 386 + 130.
            For Each SpecialDayEnt As SpecialEvent In Me.SpecialDayEvents
                If (SpecialDayEnt.IsValidData()) Then
                    SpecialDayEnt.WriteData(value, startoffset)
                    isnull = False
                End If
                startoffset += 65
                eventIndex += 1
                ' Events beyond the dimension's maximum are not written, so the list can be longer
                ' than the binary area.
                If eventIndex >= DataManager.Instance.SchedulerDimension.MaxNumberOfScheduleSpecialDays Then
                    Exit For
                End If
            Next
            ' A Null or empty default value is stored as type byte 0 followed by four zero bytes.
            If IsDefaultValueNull() Then

                If Logger.IsDebugEnabled Then Logger.Debug(String.Format("The default value is null."))

                value(DataManager.Instance.SchedulerDimension.ScheduleTypeOffset + offset) = 0
                System.Array.Copy(Tool.Array.GetArrayInitializedByValue(Of Byte)(4, 0), 0, value, DataManager.Instance.SchedulerDimension.ScheduleValueOffset + offset, 4)
            Else
                value(DataManager.Instance.SchedulerDimension.ScheduleTypeOffset + offset) = CByte(Me.TypeCode)
                ' The default value is converted through its string form to Type and written as
                ' four little-endian bytes, after the type byte that holds the numeric TypeCode.
                System.Array.Copy(Tool.Convert.ToArray(Tool.Convert.ToValue(Me.DefaultValue.ToString(), Me.Type), [Shared].Tools.Endianness.LittleEndian, 4), 0, value, DataManager.Instance.SchedulerDimension.ScheduleValueOffset + offset, 4)

                Dim j = DataManager.Instance.SchedulerDimension.ScheduleTypeOffset + offset
                ' The log prints the type byte and the four bytes that follow it.
                If Logger.IsDebugEnabled Then Logger.Debug(String.Format("The default value is {0}:{1}:{2}:{3} with type code {4} ({5})", value(j + 1), value(j + 2), value(j + 3), value(j + 4), value(j), Me.DefaultValue.ToString()))
            End If
        End Sub

        ''' <summary>
        ''' Reports whether the schedule still holds nothing but defaults: no valid effective
        ''' period, a null week schedule, no valid special event, and, when there are no events, no
        ''' default value and a type matching the shared DefaultScheduleTypeIndex. CheckError skips
        ''' all checks when this is True.
        ''' </summary>
        Protected Overridable Function IsDataNull() As Boolean
            If EffectivePeriod.IsValidData() Then Return False
            If Not WeekSchedule.IsNull() Then Return False
            ' When events exist, the default-value and type checks below are not reached; only
            ' event validity decides.
            If SpecialDayEvents.Count > 0 Then
                For Each SpecialDayEnt As SpecialEvent In SpecialDayEvents
                    If SpecialDayEnt.IsValidData() Then Return False
                Next
            Else
                If TypeValue <> ScheduleType.Null AndAlso Not String.IsNullOrEmpty(DefaultValue) Then
                    Return False
                End If
                ' A type code or enum type other than the shared default counts as user content
                ' even when there is no value.
                If Me.TypeCode <> Me.DefaultScheduleTypeIndex Then
                    Return False
                End If
                If Me.DefaultScheduleTypeIndex.Equals(ScheduleType.Enumerated) AndAlso Not Type Is Nothing AndAlso Not "Occupancy".Equals(Type.Name) Then
                    Return False
                End If
                If Me.DefaultScheduleTypeIndex.Equals(ScheduleType.Boolean) AndAlso Not Tool.[Enum].IsBooleanEnum(Type) Then
                    Return False
                End If
            End If
            Return True
        End Function

        ''' <summary>
        ''' This methods returns true if the typecode is null or the default value is either null or empty
        ''' </summary>
        ''' <returns>True if the typecode is null or the default value is either null or empty.</returns>
        ''' <remarks></remarks>
        Private Function IsDefaultValueNull() As Boolean
            ' Covers Nothing as well as the empty string that Clear, SetValue and the readers
            ' store to mean no value.
            Return Me.TypeValue = ScheduleType.Null OrElse Me.DefaultValue Is Nothing OrElse String.IsNullOrEmpty(Me.DefaultValue)
        End Function

        Protected Function IsArrayCompatible(value() As Byte, offset As Integer) As Boolean
            ' The buffer must hold Length bytes from offset; for example, with Length 600 and
            ' offset 100, at least 700 bytes are needed.
            Return Not ((value Is Nothing) OrElse (value.Length < (Length + offset)))
        End Function

        ''' <summary>
        '''  This method reads the data of the binary array with the specified offset and fills the current object
        ''' </summary>
        ''' <param name="value">The byte array to read.</param>
        ''' <param name="offset">The offset of the starting position in the binary array where the data are read.</param>
        ''' <remarks>This procedure assumes that the byte arry is compatible</remarks>
        Public Overridable Sub ReadData(value() As Byte, offset As Integer) Implements ISchedulerBinaryObject.ReadData
            ' Loads the block at offset into this schedule with change events suppressed. Any
            ' exception is logged and swallowed, which leaves FlashLoaded unchanged and the object
            ' partly updated.
            Try
                If Me.Logger.IsDebugEnabled Then Me.Logger.Debug("The schedule {0} reads data from binary array with offset {1}", Me.Index, offset)
                Me.Manual = True
                Me.EffectivePeriod.ReadData(value, offset + EffectivePeriodOffset)
                If Me.Logger.IsDebugEnabled Then Me.Logger.Debug("The schedule {0} reads type index {2} from binary array with offset {1}", Me.Index, DataManager.Instance.SchedulerDimension.ScheduleTypeOffset + offset, value(DataManager.Instance.SchedulerDimension.ScheduleTypeOffset + offset))
                Dim typeid As Byte = value(DataManager.Instance.SchedulerDimension.ScheduleTypeOffset + offset)
                Dim oldtypeindex As ScheduleType = Me.TypeCode
                Dim oldtype As Type = Me.Type
                ' Type bytes 0, 1 and 4 map directly to ScheduleType; 2, 3 and 9 all become
                ' Enumerated; 255 becomes Null; any other byte falls back to GetDefaultType. For
                ' example, byte 3 loads as Enumerated.
                Select Case typeid
                    Case 0, 1, 4
                        Me.TypeCode = CType(typeid, ScheduleType)
                    Case 2, 3, 9
                        Me.TypeCode = ScheduleType.Enumerated
                    Case 255
                        Me.TypeCode = ScheduleType.Null
                    Case Else
                        Me.TypeCode = Me.GetDefaultType()
                End Select
                ' Type is set for now to the plain system type of the code, for use while
                ' decoding; it is restored at the end when the code did not change.
                Me.Type = Tool.Convert.GetSystemType(Me.TypeCode)
                Dim start As Integer = DataManager.Instance.SchedulerDimension.ScheduleValueOffset + offset
                ' TypeValue follows the type byte: a Null byte leaves an empty default value,
                ' while any other byte decodes the four value bytes.
                If Me.TypeCode = ScheduleType.Null Then
                    Me.TypeValue = ScheduleType.Null
                    Me.DefaultValue = ""
                    If Me.Logger.IsDebugEnabled Then Me.Logger.Debug("The default value is null.")
                Else
                    Me.TypeValue = Me.TypeCode
                    Me.DefaultValue = Me.GetValueFromBinary(value, DataManager.Instance.SchedulerDimension.ScheduleValueOffset + offset, Me.TypeCode)
                    If Me.Logger.IsDebugEnabled Then Me.Logger.Debug("The default value is under binary array as ({0}, {1}, {2}, {3}) and converted to {4}.", value(start), value(start + 1), value(start + 2), value(start + 3), Me.DefaultValue.ToString())
                End If
                Me.WeekSchedule.ReadData(value, offset + WeekScheduleOffset)
                ' Events are rebuilt from scratch. Each slot is read in its own Try, so one
                ' corrupt slot is logged and skipped while the offset still advances by 65.
                Me.SpecialDayEvents.Clear()
                Dim startoffset As Integer = Schedule.SpecialDayEventsOffset + offset
                If Me.Logger.IsDebugEnabled Then Me.Logger.Debug("Reads special event data with starting offset {0}.", startoffset)
                For i As Integer = 0 To DataManager.Instance.SchedulerDimension.MaxNumberOfScheduleSpecialDays - 1
                    Try
                        Dim SpecialDayEnt As SpecialEvent = DataManager.Instance.GetObjectInstance(Of SpecialEvent)(Me, value, startoffset)
                        ' Only valid events are kept. Each is linked to this schedule, its
                        ' end-of-period values take the default value just read, and it is named
                        ' Item1, Item2 and so on by count of accepted events, so skipped slots
                        ' leave no gaps.
                        If SpecialDayEnt.IsValidData() Then
                            SpecialDayEnt.Schedule = Me
                            ResetDefaultValue(SpecialDayEnt.ListOfTimeValues)
                            SetItemName(SpecialDayEnt, "Item" & CStr((Me.SpecialDayEvents.Count + 1)))
                            Me.SpecialDayEvents.Add(SpecialDayEnt)
                        End If
                    Catch ex As Exception
                        Me.Logger.Error(String.Format("An error occured while reading special event binary data with loop index {0}", i), ex)
                    End Try
                    startoffset += 65
                Next

                ' Sorting happens after naming, so the Item numbers follow binary slot order
                ' rather than the sorted order.
                Dim sortHelper As SpecialEventSortHelper = New SpecialEventSortHelper()
                sortHelper.Sort(Me.SpecialDayEvents)
                If Me.Logger.IsTraceEnabled Then Me.Logger.Trace("Sets the special event's value ", value(start), value(start + 1), value(start + 2), value(start + 3), Me.DefaultValue.ToString())
                ' The end-of-period values of the week days are reset only here, after
                ' DefaultValue has been read.
                For Each weekday As DailySchedule In Me.WeekSchedule.DaySchedules
                    ResetDefaultValue(weekday.DaySchedule)
                Next
                ' If the block had a Null type or the same code as before, the previous code and
                ' Type are put back, which keeps a custom enum Type chosen earlier instead of the
                ' generic system type set above.
                If Me.TypeCode = ScheduleType.Null OrElse (Me.TypeCode = oldtypeindex) Then
                    Me.TypeCode = oldtypeindex
                    Me.Type = oldtype
                End If

                Me.FlashLoaded = True
            Catch ex As Exception
                Me.Logger.Error("An error occured while reading special event binary data", ex)
            Finally
                ' Manual is reset even after a failure, so later changes raise events again.
                Me.Manual = False
            End Try
        End Sub


        ''' <summary>
        ''' Decodes the four-byte little-endian value at offset according to the type code; derived
        ''' classes can override the decoding.
        ''' </summary>
        Protected Overridable Function GetValueFromBinary(value() As Byte, offset As Integer, index As ScheduleType) As Object
            Return Tool.Convert.ToObject(value, offset, [Shared].Tools.Endianness.LittleEndian, index)
        End Function


        ''' <summary>
        ''' Applies the name to whichever of the calendar entry and calendar reference the event's
        ''' period carries.
        ''' </summary>
        Private Sub SetItemName(item As SpecialEvent, name As String)
            If Not item.Period.CalendarEntry Is Nothing Then item.Period.CalendarEntry.Name = name
            If Not item.Period.CalendarReference Is Nothing Then item.Period.CalendarReference.Name = name
        End Sub

        ''' <summary>
        ''' This method resets the value of timestamped values with endofperiod set to true.
        ''' </summary>
        ''' <param name="value">The time value reference to reset.</param>
        ''' <remarks></remarks>
        Public Sub ResetDefaultValue(value As [Shared].Properties.ObjectPropertyCollection(Of Network.Data.Bacnet.TimeValue))
            ' Only entries flagged EndOfPeriod take the schedule's default value; the other
            ' entries keep their own.
            For Each time As TimeValue In value
                If time.EndOfPeriod Then
                    time.Value = Me.DefaultValue
                End If
            Next
        End Sub

#End Region

#Region "Protected Methods"
        ''' <summary>
        ''' Index is zero-based, so index 0 gives "Schedule 1".
        ''' </summary>
        Protected Function GetDefaultName(index As Integer) As String
            Return String.Format("{0} {1}", ScheduleKey, index + 1)
        End Function

        ''' <summary>
        ''' Writes ScheduleValueType, DefaultValue, EventDefaultValue, TypeValue and, for enum
        ''' types, an Enum element listing every member; ReadDefaultValueFromXml reads the same
        ''' elements back.
        ''' </summary>
        Protected Sub WriteDefaultValueToXml(writer As Xml.XmlWriter)
            writer.WriteStartElement("ScheduleValueType")
            Tool.Text.WriteXmlAttribute(writer, "Value", Me.TypeCode.ToString())
            writer.WriteEndElement()

            writer.WriteStartElement("DefaultValue")
            If Me.IsDefaultValueNull() Then
                Tool.Text.WriteXmlAttribute(writer, "Value", "Null")
                Tool.Text.WriteXmlAttribute(writer, "Numeric", CStr(-1.0R))
            Else
                Tool.Text.WriteXmlAttribute(writer, "Value", Me.DefaultValue.ToString())
                Tool.Text.WriteXmlAttribute(writer, "Numeric", CStr(System.Convert.ToDouble(Me.DefaultValue)))
            End If
            writer.WriteEndElement()

            writer.WriteStartElement("EventDefaultValue")
            If Me.EventDefaultValue Is Nothing OrElse String.IsNullOrEmpty(Me.EventDefaultValue) Then
                Tool.Text.WriteXmlAttribute(writer, "Value", "Null")
                Tool.Text.WriteXmlAttribute(writer, "Numeric", CStr(-1.0R))
            Else
                Tool.Text.WriteXmlAttribute(writer, "Value", Me.EventDefaultValue.ToString())
                Tool.Text.WriteXmlAttribute(writer, "Numeric", CStr(System.Convert.ToDouble(Me.EventDefaultValue)))
            End If

            writer.WriteEndElement()

            writer.WriteStartElement("TypeValue")
            ' TypeValue is written both as its integer, which is what ReadDefaultValueFromXml
            ' reads, and as its name.
            Tool.Text.WriteXmlAttribute(writer, "Value", CStr(System.Convert.ToInt32(Me.TypeValue)))
            Tool.Text.WriteXmlAttribute(writer, "Name", Me.TypeValue.ToString())
            writer.WriteEndElement()

            If Not Me.Type Is Nothing AndAlso Me.Type.IsEnum Then
                writer.WriteStartElement("Enum")
                Tool.Text.WriteXmlAttribute(writer, "Name", Tool.Attribute.GetTypeDisplayNameAttribute(Me.Type).DisplayName)
                ' Members are written in the order Tool.Enum.GetSortedValues returns them, each
                ' with its display name and integer value, so the enumeration can be rebuilt on
                ' load.
                For Each member As System.Enum In Tool.[Enum].GetSortedValues(Me.Type)
                    Dim Displaynameatt As Model.Enums.DisplayNameAttribute = Tool.Attribute.GetDisplayNameAttribute(member)
                    writer.WriteStartElement("Member")
                    Tool.Text.WriteXmlAttribute(writer, "DisplayName", Displaynameatt.DisplayName)
                    Tool.Text.WriteXmlAttribute(writer, "Value", CStr(System.Convert.ToInt32(CObj(member))))
                    writer.WriteEndElement()
                Next
                writer.WriteEndElement()
            End If
        End Sub

        Private Function IsEnumType() As Boolean
            Return Not Me.Type Is Nothing AndAlso Type.IsEnum
        End Function

        Protected Overridable Sub ReadDefaultValueFromXml(root As Xml.XmlElement)
            ' Order matters: TypeCode and Type are set before the values are read, because
            ' GetValueFromXml converts with Me.Type.
            Dim item As Xml.XmlElement = CType(root.SelectSingleNode("ScheduleValueType"), Xml.XmlElement)

            ' Get schedule type and load the corresponding schdule
            item = CType(root.SelectSingleNode("ScheduleValueType"), Xml.XmlElement)
            ' The code is looked up from the Value attribute by display name.
            Me.TypeCode = Tool.[Enum].GetEnumByDisplayName(Of ScheduleType)(Tool.Text.ReadXmlAttribute(item, "Value"))

            item = CType(root.SelectSingleNode("TypeValue"), Xml.XmlElement)
            ' XML without a TypeValue element loads with a Null type value.
            If item Is Nothing Then
                Me.TypeValue = ScheduleType.Null
            Else
                Me.TypeValue = CType(System.Convert.ToInt32(Tool.Text.ReadXmlAttribute(item, "Value")), ScheduleType)
            End If

            Dim EnumerateList As Xml.XmlElement = CType(root.SelectSingleNode("Enum"), Xml.XmlElement)
            ' An Enum element rebuilds or updates the enumeration from its name and members;
            ' without one, the plain system type of the code is used.
            If Not EnumerateList Is Nothing Then
                Dim typename As String = Tool.Text.ReadXmlAttribute(EnumerateList, "Name")
                Me.Type = Tool.[Enum].UpdateEnumeration(typename, GetEnumListItems(EnumerateList), EnumLookupMethod.ByDisplayNameAndMembers)
            Else
                Me.Type = Tool.Convert.GetSystemType(Me.TypeCode)
            End If
            'Sets the default value. 
            Me.m_DefaultValue = Me.GetValueFromXml(CType(root.SelectSingleNode("DefaultValue"), Xml.XmlElement))
            ' Both values are stored in the fields directly, bypassing OnPropertyChanging, so no
            ' events and no TypeValue backup logic run. An empty event default value falls back to
            ' the default value.
            Me.m_EventDefaultValue = Me.GetValueFromXml(CType(root.SelectSingleNode("EventDefaultValue"), Xml.XmlElement))
            If Me.m_EventDefaultValue Is Nothing OrElse String.IsNullOrEmpty(Me.m_EventDefaultValue) Then
                Me.m_EventDefaultValue = Me.m_DefaultValue
            End If

        End Sub

        ''' <summary>
        ''' Returns String.Empty for a missing element or for a Value that is empty or "Null".
        ''' Otherwise it converts the Numeric attribute to Type, then, for enum types, tries to
        ''' parse Value as a member name.
        ''' </summary>
        Private Function GetValueFromXml(item As Xml.XmlElement) As Object
            Dim result As Object = Nothing
            If item Is Nothing Then
                result = String.Empty
            Else
                Dim elementvalue As String = Tool.Text.ReadXmlAttribute(item, "Value")
                If String.IsNullOrEmpty(elementvalue) OrElse elementvalue.Equals("Null") Then
                    result = String.Empty
                Else
                    result = Tool.Convert.ToValue(Tool.Convert.ToLocalDecimalExpression(Tool.Text.ReadXmlAttribute(item, "Numeric")), Me.Type)
                    If Me.Type.IsEnum Then
                        Try
                            ' Parsing by name is case-sensitive; a failure is swallowed and the
                            ' numeric conversion stands.
                            result = System.Enum.Parse(Me.Type, elementvalue, False)
                        Catch ex As Exception
                        End Try
                    End If
                End If
            End If
            Return result
        End Function

        ''' <summary>
        ''' Each Member element becomes an item whose Name equals its DisplayName and whose
        ''' NumericValue comes from Value; the list then goes through Tool.Text.ResetNamesAndIndex
        ''' before it is returned.
        ''' </summary>
        Private Function GetEnumListItems(root As Xml.XmlElement) As EnumEditorList
            Dim EnumList As New EnumEditorList()
            For Each item As Xml.XmlElement In root.SelectNodes("Member")
                Dim enumitem As New EnumEditorItem()
                enumitem.NumericValue = System.Convert.ToInt32(Tool.Text.ReadXmlAttribute(item, "Value"))
                enumitem.DisplayName = Tool.Text.ReadXmlAttribute(item, "DisplayName")
                enumitem.Name = enumitem.DisplayName
                EnumList.Add(enumitem)
            Next
            Tool.Text.ResetNamesAndIndex(EnumList)
            Return EnumList
        End Function

#End Region


#Region "Xml Methods"
        ''' <summary>
        ''' This method serializes the current schedule according to the following format:
        ''' <Schedule>   
        '''     <ScheduleValueType Value="" />   If the typecode is null
        '''                        Numeric = -1
        '''     <DefaultValue Value="Null" /> Else Numeric = numeric value of the value
        '''                        Value = Value
        '''     <TypeValue Value="2" Name="Occupancy" />  
        ''' </summary>
        ''' <param name="writer">The xml writer in which the schedule has to be serialized.</param>
        ''' <remarks></remarks>
        Public Sub WriteXml(writer As Xml.XmlWriter, name As String, withVersion As Boolean)

            'Writes the begining of the schedule xml and its defined name that can be either schedule or saved_schedule
            writer.WriteStartElement(name)
            ' Each versioned write increments Version and stamps the UTC time, so two ToXml(True)
            ' calls produce different output.
            If withVersion Then
                Tool.Text.WriteXmlAttribute(writer, "Date", DateTime.UtcNow.ToString("yyyy-MM-dd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture))
                Me.Version += 1
                Tool.Text.WriteXmlAttribute(writer, "Version", CStr(Me.Version))
            End If

            ' Records the runtime class name of the derived schedule.
            Tool.Text.WriteXmlAttribute(writer, "Type", Me.GetType().Name)
            Tool.Text.WriteXmlAttribute(writer, "Index", CStr(Me.Index))
            Tool.Text.WriteXmlAttribute(writer, "Name", Me.Name)
            ' ReadXml does not read this attribute back.
            Tool.Text.WriteXmlAttribute(writer, "IsEmpty", CStr(Me.IsEmpty()))
            If Me.EffectivePeriod IsNot Nothing Then
                Me.EffectivePeriod.WriteXml(writer, "EffectiveDateRange")
            End If

            Me.WriteDefaultValueToXml(writer)

            writer.WriteStartElement("SpecialDayEvents")
            For Each dateRange As SpecialEvent In Me.SpecialDayEvents
                dateRange.WriteXml(writer, "SpecialEvent")
            Next
            writer.WriteEndElement()
            ' The week schedule element is written last, after the special events.
            Me.WeekSchedule.WriteXml(writer, "WeekSchedule")

            writer.WriteEndElement()
        End Sub


        ''' <summary>
        ''' This method replaces the current data by the data define in an xnl string.
        ''' </summary>
        ''' <param name="root">The Xml element where to read the schedule data.</param>
        ''' <remarks></remarks>
        Public Sub ReadXml(root As Xml.XmlElement) Implements ISchedulerBinaryObject.ReadXml
            ' Replaces all data from root with change events suppressed. Any exception is logged
            ' and swallowed, so DatabaseLoaded is not set to True and the schedule may be left
            ' partly loaded after Clear.
            Try
                Me.Manual = True
                Dim item As Xml.XmlElement
                Me.Clear()
                Try
                    ' A missing or unparsable Version is ignored; otherwise the higher of the XML
                    ' and current versions is kept, so the version never goes down.
                    Me.Version = Math.Max(System.Convert.ToInt64(Tool.Text.ReadXmlAttribute(root, "Version")), Me.Version)
                Catch ex As Exception

                End Try

                ' An existing non-negative index is kept, so loading XML into a numbered slot does
                ' not move it.
                If Me.Index < 0 Then
                    Me.Index = System.Convert.ToInt64(Tool.Text.ReadXmlAttribute(root, "Index"))
                End If
                ' The current name is the fallback for a missing Name attribute.
                Me.Name = Tool.Text.ReadXmlAttribute(root, "Name", Me.Name)
                item = CType(root.SelectSingleNode("EffectiveDateRange"), Xml.XmlElement)
                If Not item Is Nothing Then
                    Me.EffectivePeriod.ReadXml(item)
                Else
                    ' Without an EffectiveDateRange element, the period becomes the all-Any range.
                    Me.EffectivePeriod = DataManager.Instance.GetObjectInstance(Of DateRange)({StaticDayMenu.Any, StaticMonthMenu.Any, StaticYearMenu.Any, StaticDayMenu.Any, StaticMonthMenu.Any, StaticYearMenu.Any})
                End If


                Me.ReadDefaultValueFromXml(root)

                Me.SpecialDayEvents.Clear()
                For Each item In root.SelectNodes("SpecialDayEvents/SpecialEvent")
                    ' XML special events are capped at MaxLimitNumberOfScheduleSpecialDays, the
                    ' limit CheckError enforces. This limit is separate from the
                    ' MaxNumberOfScheduleSpecialDays used by WriteData and ReadData.
                    If Me.SpecialDayEvents.Count >= DataManager.Instance.SchedulerDimension.MaxLimitNumberOfScheduleSpecialDays Then Exit For
                    Dim NewSpecialEvent As SpecialEvent = DataManager.Instance.GetObjectInstance(Of SpecialEvent)(Me)
                    NewSpecialEvent.Schedule = Me
                    NewSpecialEvent.ReadXml(item)
                    Me.SpecialDayEvents.Add(NewSpecialEvent)
                Next

                ' A fresh WeekSchedule instance replaces the old one rather than the old one being
                ' cleared.
                Me.WeekSchedule = DataManager.Instance.GetObjectInstance(Of WeekSchedule)(Me)
                ' The XML Index is read here only for the debug message.
                Dim xmlIndex As Integer = CType(Tool.Text.ReadXmlAttribute(root, "Index"), Integer)
                If Logger.IsDebugEnabled Then
                    Logger.Debug(String.Format("Reading Xml Schedule {0}", xmlIndex))
                End If
                Me.WeekSchedule.ReadXml(CType(root.SelectSingleNode("WeekSchedule"), Xml.XmlElement))
                ' A Null type code after loading falls back to the default of the derived class.
                If Me.TypeCode = ScheduleType.Null Then Me.TypeCode = Me.GetDefaultType()
                Me.DatabaseLoaded = True
            Catch ex As Exception
                Me.Logger.Error(String.Format("An error occured while reading schedule Xml data. The error was:"), ex)
                Return
            Finally
                Me.Manual = False
            End Try

        End Sub
#End Region

#Region "Overridable Methods"

        ''' <summary>
        ''' This method checks if the current schedule has a null type value.
        ''' </summary>
        ''' <returns>True if the schedule has a null type value.</returns>
        ''' <remarks></remarks>
        Public Function IsEmpty() As Boolean Implements ISchedulerBinaryObject.IsEmpty
            ' Only a Null or NotDefined type value can be empty, and then only if the effective
            ' period is empty, there are no special events and the week schedule is empty; any
            ' other type value is never empty.
            Select Case Me.TypeValue
                Case ScheduleType.Null, ScheduleType.NotDefined
                    If Me.EffectivePeriod IsNot Nothing AndAlso Not Me.EffectivePeriod.IsEmpty() Then Return False
                    If Me.SpecialDayEvents.Count > 0 Then Return False
                    Return Me.WeekSchedule.IsEmpty()
                Case Else
                    Return False
            End Select

        End Function
#End Region

#Region "Implement"

#Region "Public Method"

        ''' <summary>
        ''' This methods returns the name of the schedule.
        ''' </summary>
        ''' <returns>the name of the schedule.</returns>
        ''' <remarks></remarks>
        Public Overrides Function ToString() As String
            Return Me.Name
        End Function
#End Region
#End Region


        ''' <summary>
        ''' This method returns the xml representation of the current schedule
        ''' </summary>
        ''' <returns>The xml string representation of the current schedule.</returns>
        ''' <remarks></remarks>
        Public Function ToXml(withVersion As Boolean) As String Implements ISchedulerBinaryObject.ToXml
            ' The root element is named "Schedule", which is the node LoadXml looks for.
            Dim sb As New System.Text.StringBuilder
            Using writer As Xml.XmlWriter = Tool.Text.GetXmlWriter(sb)
                Me.WriteXml(writer, Schedule.ScheduleKey, withVersion)
            End Using
            Return sb.ToString()
        End Function


        ''' <summary>
        ''' This method takes an xml string an returns a schedule object
        ''' </summary>
        ''' <param name="xml">The xml string to load.</param>
        ''' <param name="withoutname">Boolean flag if the name of the given schedule object must be used instead of the name provided by the xml schedule.</param>
        ''' <remarks></remarks>
        Public Sub LoadXml(xml As String, withoutname As Boolean, withException As Boolean) Implements ISchedulerBinaryObject.LoadXml
            ' The name before loading is kept because ReadXml and Clear may replace it.
            Dim actualname As String = Me.Name
            If Not String.IsNullOrEmpty(xml) Then
                Dim doc As New Xml.XmlDocument()
                ' Malformed XML throws from XmlDocument.LoadXml before any data is changed.
                doc.LoadXml(xml)
                Me.ReadXml(CType(doc.SelectSingleNode(Schedule.ScheduleKey), Xml.XmlElement))
            Else
                Me.Clear()
            End If
            ' With withoutname, the old name is put back silently under Manual. Otherwise a Name
            ' change event is raised by hand, since ReadXml ran with events suppressed.
            If Not Me.Name.Equals(actualname) Then
                If withoutname Then
                    Me.Manual = True
                    Me.Name = actualname
                    Me.Manual = False
                Else
                    Me.OnPropertyChanged(Me.Name, actualname, "Name")
                End If
            End If
            ' withException turns validation failures into a ScheduleException thrown by
            ' CheckError.
            If withException Then
                Me.CheckError()
            End If
        End Sub

        ''' <summary>
        ''' This method checks the error in the object and generates an exception if it is not compliant.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub CheckError() Implements ISchedulerBinaryObject.CheckError
            ' A schedule that still holds only defaults passes unchecked. Otherwise the type code,
            ' effective period, event count, each event and the week schedule are checked in that
            ' order, and the first failure throws.
            If Not Me.IsDataNull() Then
                If Me.Logger.IsDebugEnabled Then Me.Logger.Debug(String.Format("Check Error In Schedule {0}", Index))
                If Me.TypeCode = ScheduleType.Null Then Throw New ScheduleException(String.Format("Schedule Type null error ({0})", Name))

                If Me.EffectivePeriod IsNot Nothing Then
                    Try
                        Me.EffectivePeriod.CheckError()
                    Catch ex As Exception
                        ' Effective period failures are wrapped in a ScheduleException with the
                        ' original as the inner exception; exceptions from events and the week
                        ' schedule propagate as thrown.
                        Throw New ScheduleException(String.Format("Invalid effective period error"), ex)
                    End Try
                End If

                If Me.SpecialDayEvents.Count > DataManager.Instance.SchedulerDimension.MaxLimitNumberOfScheduleSpecialDays Then
                    Throw New ScheduleException(String.Format("Maximum number ({0}) of special events  exceeded error error", DataManager.Instance.SchedulerDimension.MaxLimitNumberOfScheduleSpecialDays))
                End If

                For Each item As SpecialEvent In Me.SpecialDayEvents
                    item.CheckError()
                Next

                Me.WeekSchedule.CheckError()
            End If
        End Sub

        ''' <summary>
        ''' This class converts the current schedule according to a new value type.
        ''' </summary>
        ''' <param name="value">An instance of ScheduleManager that contains a weekviewmanager whose eventagent is specified by the eventagentkey property.</param>
        ''' <remarks></remarks>
        Public Sub ConvertValue(value As ScheduleManager)
            ' Type is taken from the event agent first; then the week schedule and each special
            ' event convert their values using the same manager.
            Me.Type = value.WeekViewManager.EventAgent.GetValueType()
            Me.WeekSchedule.ConvertValue(value)
            For Each Evt As SpecialEvent In Me.SpecialDayEvents
                Evt.ConvertValue(value)
            Next
        End Sub


        ''' <summary>
        ''' This method raised the PropertyChangingEvent and the PropertyChangedEvent if reference is different from value
        ''' </summary>
        ''' <param name="reference">The current value</param>
        ''' <param name="value">The new value</param>
        ''' <param name="name">The name of the property</param>
        ''' <returns>Boolean flag if the property value has changed.</returns>
        ''' <remarks></remarks>
        Protected Overridable Function OnPropertyChanging(reference As Object, value As Object, name As String) As Boolean
            ' Tool.RunTime.OnPropertyChanging decides whether the value changed, and only then is
            ' PropertyChanged raised, and only when Manual is False. The return value tells
            ' setters such as TypeCode and EventAgentKey whether anything changed.
            If Tool.RunTime.OnPropertyChanging(Of Schedule)(Me, reference, value, name) Then
                If Not Manual Then
                    RaiseEvent PropertyChanged(Me, New PropertyChangedArgs(Me, value, reference, name))
                End If
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' This method resets the binary image of the schedule by the default one
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub Clear() Implements ISchedulerBinaryObject.Clear
            ' TypeValue is set to Null before DefaultValue is cleared, so the TypeValue setter
            ' first backs up a non-empty default value, and a later switch to a matching type
            ' restores it.
            Me.TypeCode = Me.GetDefaultType()
            Me.TypeValue = ScheduleType.Null
            Me.DefaultValue = ""
            ' The next read of EffectivePeriod replaces this Nothing with a fresh all-Any range.
            Me.EffectivePeriod = Nothing
            Me.SpecialDayEvents.Clear()
            Me.WeekSchedule.Clear()
            ' Name returns to the default derived from Index.
            Me.Name = Me.GetDefaultName(Me.Index)
        End Sub

        Public Sub ChangeType(newType As Type)
            ' The children are converted before Type is updated, and the event agent binding is
            ' then dropped.
            WeekSchedule.ChangeType(newType)
            For Each evt As SpecialEvent In SpecialDayEvents
                evt.ChangeType(newType)
            Next
            Type = newType
            EventAgentKey = String.Empty
        End Sub

        Public Sub SetValue(value As Object)
            ' An empty value clears the default and marks the type value Null. Any other value is
            ' stored and TypeValue is set to TypeCode, whose setter may replace the value with the
            ' backup or a type default if its .NET type does not map to TypeCode.
            If value Is Nothing OrElse String.IsNullOrEmpty(value) Then
                DefaultValue = ""
                TypeValue = ScheduleType.Null

            Else
                DefaultValue = value
                TypeValue = TypeCode
            End If
        End Sub

        Public Sub CalculateCrc32(binaryValue() As Byte, xmlValue() As Byte, offset As Integer)
            ' The binary CRC covers the 255-filled GetBuffer image. The XML CRC uses ToXml(False),
            ' which adds no date and leaves Version unchanged, so repeated calls give the same
            ' result for unchanged data. Both CRCs are copied into the caller's arrays at the same
            ' offset, and those arrays must have room for them.
            Dim buffer() As Byte = GetBuffer()
            Me.BinaryCrc32 = Tool.Text.GetCrc32(buffer)
            Me.XmlCrc32 = Tool.Text.GetCrc32(Tool.Convert.ToByteArray(Me.ToXml(False)))
            System.Array.Copy(Me.BinaryCrc32, 0, binaryValue, offset, Me.BinaryCrc32.Length)
            System.Array.Copy(Me.XmlCrc32, 0, xmlValue, offset, Me.XmlCrc32.Length)
        End Sub

        ''' <summary>
        ''' This method returns true if the name is even length, does not contain the null character, begin and end with a white space character.
        ''' </summary>
        ''' <returns>The result of the check of the name validity.</returns>
        ''' <remarks></remarks>
        Public Overridable Function IsValidBinaryName(value() As Byte) As Boolean
            ' The check itself is Tool.Text.IsValidName; derived classes may override it.
            Return Tool.Text.IsValidName(value)
        End Function

        ''' <summary>
        ''' This method change the value of schedule and raise the property changed event
        ''' </summary>
        ''' <param name="newName"></param>
        ''' <param name="oldName"></param>
        ''' <param name="propertyName"></param>
        ''' <remarks></remarks>
        Public Sub OnPropertyChanged(newName As String, oldName As String, propertyName As String)
            ' Raises the event regardless of Manual and without comparing the values.
            RaiseEvent PropertyChanged(Me, New PropertyChangedArgs(Me, newName, oldName, propertyName))
        End Sub


#Region "Fields"

        Private m_EffectivePeriod As DateRange
        Private m_WeekSchedule As WeekSchedule
        ''' <summary>
        ''' Starts as an empty list, so SpecialDayEvents can be used before any load.
        ''' </summary>
        Private m_SpecialDayEnts As New List(Of SpecialEvent)
        Private m_TypeCode As ScheduleType
        Private m_DefaultValue As Object
        Private m_Offset As Integer
        Private m_Version As Long
        Private m_Index As Integer
        Private m_Type As Type = Nothing
        ''' <summary>
        ''' Starts as Null, so a new schedule has no default value until SetValue or a reader sets
        ''' one.
        ''' </summary>
        Private m_TypeValue As ScheduleType = ScheduleType.Null
        Private m_Values As New List(Of EnumEditorItem)
        Private m_DatabaseLoaded As Boolean = False
        Private m_FlashLoaded As Boolean = False
        Private m_EventAgentKey As String
        Private m_Modified As Boolean = False
        Private m_Name As String
        Private m_BinaryCrc32() As Byte
        Private m_XmlCrc32() As Byte
        Private m_EventDefaultValue As Object
        ''' <summary>
        ''' Holds the last non-empty default value cleared by a switch to a Null type value, or the
        ''' converted default from the constructor; the TypeValue setter restores it when the types
        ''' match.
        ''' </summary>
        Private m_DefaultValuebackup As Object
        Private m_Manual As Boolean = False
        ''' <summary>
        ''' Shared default for all schedules, starting as Enumerated.
        ''' </summary>
        Private Shared m_DefaultScheduleType As ScheduleType = ScheduleType.Enumerated
#End Region

    End Class

End Namespace
