' Models a BACnet/IP schedule in three forms: a fixed-size byte record (a name plus one
' object-type byte), a device schedule object reached through an IBacnetService, and device-format
' XML or JSON text. SetObject fills the model from a device object. It picks the value type from
' the object's primitive type, may build an enumeration type from the state-text property, then
' copies the name, effective period, weekly schedule, special events and default, and converts
' every time value to that type. Save writes back the other way, one property save at a time, and
' then writes state text and special-event names. m_BacnetObject is the shared link: Save and the
' service helpers dereference it, so SetObject must have supplied a device object first.
Imports Braretix.Shared
Imports Braretix.Shared.Properties
Imports Braretix.Scheduler.Model.Enums
Imports Braretix.Scheduler.Tool
Imports Braretix.Scheduler.UI
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Bacnet.Asn
Imports Braretix.Network.Data.Bacnet.Services

Namespace Model.Data.IP

    ''' <summary>
    ''' Represents a Bacnet scheduled object
    ''' </summary>
    Public Class BacnetIPSchedule : Inherits Schedule


        ''' <summary>
        ''' The schedule default type 
        ''' </summary>
        Public Const DefaultScheduleType As ScheduleType = ScheduleType.Enumerated

        ''' <summary>
        ''' Bacnet object name max length
        ''' </summary>
        Friend Const NameLength As Integer = 32

        ''' <summary>
        ''' The object-type byte takes one byte directly after the 32-byte name: ReadData and
        ''' WriteData index it at the name offset plus NameLength.
        ''' </summary>
        Friend Const ObjectTypeLength As Integer = 1

        ''' <summary>
        ''' Represents schedule types to write and read through schedule attribute "object Type"
        ''' </summary>
        Public Const BacnetObjectTypeBinary As Integer = 1
        ''' <summary>
        ''' WriteData writes the literal values 1, 2 and 0 for boolean, integer or enumerated, and
        ''' float schedules. These constants name the same codes, and 255 marks a schedule that is
        ''' empty offline or has an unmapped type.
        ''' </summary>
        Public Const BacnetObjectTypeMultistate As Integer = 2
        Public Const BacnetObjectTypeAnalog As Integer = 0
        Public Const BacnetObjectTypeHidden As Integer = 255

        Public Const IsEnumModiable As Boolean = True

        '''<summary>
        ''' Represents the schedule enumeration state text identifier
        ''' </summary>
        Public Const StateTextIdentifier As Integer = 1029

        ''' <summary>
        ''' Represents the special event names property identifier
        ''' </summary>
        Public Const SpecialEventNamesIdentifier As Integer = 1031

        ' Represents the schedule object type (0=analog(double field) or 1= binary or 2=multistate)
        Private m_ObjectType As Integer

        ' Represents the bacnet object
        Private m_BacnetObject As Braretix.Network.Data.Bacnet.Schedule
        '''<summary>
        ''' Represents the bacnet object
        ''' </summary>
        Public ReadOnly Property BacnetObject As Braretix.Network.Data.Bacnet.Schedule
            Get
                Return m_BacnetObject
            End Get
        End Property

        ''' <summary>
        ''' ReadEnumeration sets this to True before each state-text read and to False when that
        ''' read throws. SetObject then lets a boolean schedule take an enumeration type only while
        ''' it is True, so a device that rejects the read keeps plain Boolean values.
        ''' </summary>
        Private m_SupportingStateString As Boolean = True

        ''' <summary>
        ''' Initializes a new instance 
        ''' </summary>
        Public Sub New(value As ScheduleType, index As Integer)
            ' Chains with an empty-string default value. The chained constructor has already
            ' created a week schedule, and this line replaces it with another fresh one bound to
            ' this instance.
            Me.New(value, "", index)
            WeekSchedule = New BacnetIPWeekSchedule(Me)
        End Sub

        ''' <summary>
        ''' Initializes a new instance 
        ''' </summary>
        Public Sub New(value As ScheduleType, defaultvalue As Object, index As Integer)
            ' The base constructor sets up type, default and index first, so the week schedule
            ' created next can bind to a fully built owner. DefaultScheduleTypeIndex is then
            ' forced to Enumerated, whatever type was passed in.
            MyBase.New(value, defaultvalue, index)
            WeekSchedule = New BacnetIPWeekSchedule(Me)
            ' Specific case for classic indexes
            DefaultScheduleTypeIndex = ScheduleType.Enumerated
        End Sub

        ''' <summary>
        ''' Initializes a new instance 
        ''' </summary>
        Public Sub New(index As Integer)
            ' The index-only constructor means an Enumerated schedule with default 0. FromXml and
            ' the static transforms use it with index 0 as a blank to load into.
            Me.New(ScheduleType.Enumerated, 0, index)
            ' Specific case for classic indexes
            DefaultScheduleTypeIndex = ScheduleType.Enumerated
        End Sub

        ''' <summary>
        ''' Initializes a new instance
        ''' </summary>
        ''' <param name="value">the value to set</param>
        Public Sub New(value As Byte(), offset As Integer, index As Integer)
            ' Builds a default Enumerated schedule first, then overlays whatever the byte record
            ' holds starting at offset.
            Me.New(index)
            ReadData(value, offset)
        End Sub

        ''' <summary>
        ''' Creates a new ScheduleValue from the specified xml content.
        ''' </summary>
        Public Shared Function FromXml(xml As String) As Schedule
            ' LoadXml is called with both flags False here, while the Transform functions pass
            ' True as the third flag before running CheckError.
            Dim value As New BacnetIPSchedule(0)
            value.LoadXml(xml, False, False)
            Return value
        End Function

        ''' <summary>
        ''' Defines the default type
        ''' </summary>
        Protected Overrides Function GetDefaultType() As ScheduleType
            Return ScheduleType.Enumerated
        End Function

#Region " Data Management " 

        ''' <summary>
        ''' Reads the bytes
        ''' </summary>
        Public Overrides Sub ReadData(value As Byte(), offset As Integer)
            ' The base class parses its own part of the record first. This override then reads
            ' only the name and the object-type byte.
            MyBase.ReadData(value, offset)

            ' The name position comes from the scheduler dimension of the DataManager singleton
            ' and is relative to offset. The record holds the name at offset+localOffset for 32
            ' bytes and the type byte at offset+localOffset+32.
            Dim localOffset As Integer = DataManager.Instance.SchedulerDimension.GetScheduleNameOffset()

            Dim nameData(NameLength - 1) As Byte
            ' Array.Copy throws if the buffer ends before all 32 name bytes, so callers must pass
            ' a full record.
            System.Array.Copy(value, offset + localOffset, nameData, 0, NameLength)

            ' First test only, the first character of the schdule name
            ' The case of Biff schedule name : 0xFF0000FF00000000000000000000000000000000000000000000000000000000 
            If IsValidBinaryName(nameData) Then
                ' Trim(Chr(0)) strips the NUL padding that WriteData adds. When the bytes fail the
                ' check, Name keeps its constructor default rather than taking unreadable text.
                Name = System.Text.Encoding.UTF8.GetString(nameData).Trim(Chr(0))
            End If

            ' The raw type byte is kept as is (0, 1, 2 or 255 when written by WriteData). It is
            ' not mapped back to TypeCode here.
            m_ObjectType = value(offset + localOffset + NameLength)
        End Sub

        ''' <summary>
        ''' Writes the bytes
        ''' </summary>
        Public Overrides Sub WriteData(ByRef value As Byte(), offset As Integer)

            Dim localOffset As Integer = DataManager.Instance.SchedulerDimension.GetScheduleNameOffset()

            ' An empty or default schedule writes only the type byte, and the name bytes and base
            ' data already in the buffer are left untouched. Online, the device decides visibility
            ' through GetVisibleByte; offline, the schedule is always marked hidden (255).
            If IsDataNull() OrElse IsEmpty() Then
                If DataManager.Instance.OnlineOperation Then
                    value(offset + localOffset + NameLength) = GetVisibleByte()
                Else
                    value(offset + localOffset + NameLength) = BacnetObjectTypeHidden
                End If
                Return
            End If

            ' The base data is written only for schedules that carry data, after the empty case
            ' has returned.
            MyBase.WriteData(value, offset)

            'Converts the name into bytes
            Dim tempName As String = Name.Substring(0, Math.Min(NameLength, Name.Length))
            ' Up to 32 characters can encode to more than 32 UTF-8 bytes: 32 copies of "é" give 64
            ' bytes, so the byte length must be cut again below.
            Dim tempNameBytes As Byte() = System.Text.Encoding.UTF8.GetBytes(tempName)
            ' A zero-filled 32-byte buffer pads short names with NULs, which ReadData later trims
            ' away.
            Dim nameBytes As Byte() = Array.GetArrayInitializedByValue(Of Byte)(NameLength, 0)

            ' The cut ends on a whole character.
            Dim copyLength As Integer = Tool.Convert.GetUtf8CutLength(tempNameBytes, NameLength)
            ' Example: "Café" encodes to 5 bytes, so copyLength is 5 and bytes 5 to 31 stay zero.
            ' A longer name is cut at or below 32 bytes on a character boundary.
            System.Array.Copy(tempNameBytes, 0, nameBytes, 0, copyLength)

            ' Writes the name
            System.Array.Copy(nameBytes, 0, value, offset + localOffset, nameBytes.Length)

            ' UnsignedInteger, SignedInteger and Enumerated all share multistate code 2, so
            ' ReadData cannot tell them apart from this byte. Null and any unlisted type are
            ' written as hidden.
            Select Case TypeCode
                Case ScheduleType.Boolean
                    value(offset + localOffset + NameLength) = 1
                Case ScheduleType.UnsignedInteger, _
                    ScheduleType.SignedInteger, _
                    ScheduleType.Enumerated
                    value(offset + localOffset + NameLength) = 2
                Case ScheduleType.Float
                    value(offset + localOffset + NameLength) = 0
                Case Else
                    value(offset + localOffset + NameLength) = BacnetObjectTypeHidden
            End Select
        End Sub

        ''' <summary>
        ''' Gets the visible byte
        ''' </summary>
        Private Function GetVisibleByte() As Byte

            ' An offline device always gives hidden (255), without asking any data manager.
            If Not DataManager.Instance.IsDeviceOnline(False) Then Return BacnetObjectTypeHidden

            ' Only these two data manager types can report a per-index visibility byte. With any
            ' other active manager the schedule is reported as hidden.
            If TypeOf (DataManager.Instance) Is BacnetIPDataManager _
                Then Return CType(DataManager.Instance, BacnetIPDataManager).GetScheduleVisibleByte(Index)

            If TypeOf (DataManager.Instance) Is PlatForms.IP.BacnetIPObjectCreator _
                Then Return CType(DataManager.Instance, PlatForms.IP.BacnetIPObjectCreator).GetScheduleVisibleByte(Index)

            Return BacnetObjectTypeHidden
        End Function

        ''' <summary>
        ''' Whether or not the schedule data is empty.
        ''' </summary>
        Protected Overrides Function IsDataNull() As Boolean
            ' A schedule whose name differs from the default for its index counts as holding data,
            ' even if the base class would call it empty. Only a default-named schedule falls back
            ' to the base test.
            If Not Name.Equals(GetDefaultName(Index)) Then Return False

            Return MyBase.IsDataNull()
        End Function

#End Region

#Region " Device and Database operations "

        ''' <summary>
        ''' Sets the datasource - a device schedule object.
        ''' </summary>
        ''' <param name="bacnetObject">The Bacnet schedule object</param>
        Friend Sub SetObject(bacnetObject As Braretix.Network.Data.Bacnet.Schedule, enumTypeXml As Type, loadData As Boolean)

            ' Sets the bacnet object
            m_BacnetObject = bacnetObject

            ' Passing Nothing clears the link, so a later Save throws. With loadData False the
            ' object is linked but the model keeps its current contents.
            If m_BacnetObject Is Nothing Then Return
            If Not loadData Then Return

            Dim enumerationList As Type = Nothing

            ' Gets the schedule type
            Dim primitiveType As AsnPrimitiveType = m_BacnetObject.GetScheduleType()

            ' Updates the schedule Type 
            Select Case primitiveType
                ' Boolean and enumerated objects try to read state text, which may return a
                ' generated enumeration type. Real (float) objects never read it.
                Case AsnPrimitiveType.Boolean
                    TypeCode = ScheduleType.Boolean
                    enumerationList = ReadEnumeration(enumTypeXml)
                Case AsnPrimitiveType.Real
                    TypeCode = ScheduleType.Float
                Case Else
                    TypeCode = ScheduleType.Enumerated
                    enumerationList = ReadEnumeration(enumTypeXml)
            End Select

            ' Starts from the plain system type for TypeCode and swaps in the enumeration type
            ' only when one was read.
            Dim defaultType As Type = Convert.GetSystemType(TypeCode)

            If enumerationList IsNot Nothing Then
                Select Case TypeCode
                    Case ScheduleType.Boolean
                        ' A boolean schedule keeps System.Boolean when the state-text read threw,
                        ' even if enumTypeXml supplied a type.
                        If Not m_SupportingStateString Then Exit Select
                        defaultType = enumerationList
                    Case ScheduleType.Enumerated
                        defaultType = enumerationList
                End Select
            End If

            ' Updates the type
            Type = defaultType
            ' The schedule kind is derived back from the chosen Type, not from TypeCode, and
            ' becomes the conversion target for the default and every time value below.
            Dim scheduleValueType As ScheduleType = Convert.GetScheduleTypeByType(Type)

            ' updates the name and effective period 
            Name = m_BacnetObject.Name
            ' The device effective period is wrapped rather than used directly, so the model holds
            ' its own BacnetIPDateRange.
            EffectivePeriod = New BacnetIPDateRange(m_BacnetObject.EffectivePeriod)

            ' Loads events
            WeekSchedule.DaySchedules.Clear()
            ' The old day list is emptied and a new week schedule is built from the device weekly
            ' schedule, bound to this instance.
            WeekSchedule = New BacnetIPWeekSchedule(Me, bacnetObject.WeeklySchedule)

            ' Special events
            AddSpecialEvents()

            ' update default property
            DefaultValue = If(m_BacnetObject.ScheduleDefault Is Nothing, "", CObj(m_BacnetObject.ScheduleDefault))

            ' Device values arrive as primitives, so a default of a different type is converted.
            ' For example, the integer 2 becomes the enumeration member whose value is 2.
            If Not Text.IsValueNull(DefaultValue) AndAlso DefaultValue.GetType IsNot Type Then
                DefaultValue = Convert.ToValue(scheduleValueType, DefaultValue, Type)
            End If

            ' TypeValue is set only when the device gave a default. A null default leaves the
            ' previous TypeValue in place.
            If Not Text.IsValueNull(DefaultValue) Then
                TypeValue = TypeCode
            End If

            ' Each day's entries are converted to Type. End-of-period (null) entries take the
            ' schedule default so the editor shows the fallback value, and StartWeekDay is stamped
            ' with the owning day's index.
            For Each day As DailySchedule In WeekSchedule.DaySchedules
                For Each tv As TimeValue In day.DaySchedule
                    If Not Text.IsValueNull(tv.Value) AndAlso tv.Value.GetType IsNot Type Then
                        tv.Value = Convert.ToValue(scheduleValueType, tv.Value, Type)
                    End If
                    If tv.EndOfPeriod Then
                        tv.Value = DefaultValue
                    End If
                    tv.StartWeekDay = day.Index
                Next
            Next

            ' Special events get the same conversion and end-of-period handling. They have no
            ' fixed weekday, so StartWeekDay is set to today's weekday.
            For Each se As SpecialEvent In SpecialDayEvents
                For Each tv As TimeValue In se.ListOfTimeValues
                    If Not Text.IsValueNull(tv.Value) AndAlso tv.Value.GetType IsNot Type Then
                        tv.Value = Convert.ToValue(scheduleValueType, tv.Value, Type)
                    End If
                    If tv.EndOfPeriod Then
                        tv.Value = DefaultValue
                    End If
                    tv.StartWeekDay = Date.Today.DayOfWeek
                Next
            Next

            ' Names are read last because SetSpecialEventNames pairs them by position with the
            ' events that AddSpecialEvents just created.
            ReadSpecialEventNames()
        End Sub

        ''' <summary>
        ''' Sends the state-text list built from Type to the device. Any exception from the service
        ''' is swallowed, so Save goes on to the default value and special-event names.
        ''' </summary>
        Private Sub WriteEnumerationProperty()
            Dim service As IBacnetService = m_BacnetObject.Device.GetService(Of IBacnetService)()

            Try
                service.WriteObjectProperty(m_BacnetObject.ObjectIdentifier, StateTextIdentifier, GetEnumerationList())
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Returns defaultType unchanged when the read throws or yields no entries. Otherwise it
        ''' creates or updates an enumeration named after defaultType, or "Enumeration" plus Index
        ''' (e.g. "Enumeration3") when no type was given, matched by display name and members.
        ''' </summary>
        Private Function ReadEnumeration(defaultType As Type) As Type
            Dim newType As Type = defaultType

            Dim service As IBacnetService = m_BacnetObject.Device.GetService(Of IBacnetService)()

            Dim stateString As ObjectPropertyCollection(Of BacnetIPStringValue) = Nothing

            Try
                ' Reset before each read so that a failure on an earlier object does not block
                ' this one.
                m_SupportingStateString = True
                stateString = CType(service.ReadObjectProperty(m_BacnetObject.ObjectIdentifier, StateTextIdentifier, GetType(ObjectPropertyCollection(Of BacnetIPStringValue))), ObjectPropertyCollection(Of BacnetIPStringValue))
            Catch ex As Exception
                m_SupportingStateString = False
            End Try

            If stateString IsNot Nothing AndAlso stateString.Count > 0 Then
                newType = Tool.Enum.UpdateEnumeration(If(defaultType IsNot Nothing, defaultType.Name, "Enumeration" & Index), GetEnumListItems(stateString), EnumLookupMethod.ByDisplayNameAndMembers)
            End If

            Return newType
        End Function

        ' Return an enum listviewitem from a ObjectPropertyCollection(Of BacnetIPStringValue)
        Private Function GetEnumListItems(items As ObjectPropertyCollection(Of BacnetIPStringValue)) As EnumEditorList

            ' Each device string becomes one item. The numeric value comes from Convert.ToInt32
            ' (True gives 1, False gives 0), and the member name is the display text without
            ' spaces, so "Fan On" becomes "FanOn". ResetNamesAndIndex then normalizes the whole
            ' list.
            Dim newItem As New EnumEditorList

            For Each stringValue As BacnetIPStringValue In items
                Dim tempItem As New EnumEditorItem
                tempItem.NumericValue = System.Convert.ToInt32(stringValue.Value)
                tempItem.DisplayName = stringValue.String
                tempItem.Name = tempItem.DisplayName.Replace(" ", "")
                newItem.Add(tempItem)
            Next

            Text.ResetNamesAndIndex(newItem)

            Return newItem
        End Function

        ' Create and add Special event when reading bacnet object
        Private Sub AddSpecialEvents()
            ' Cleared first so that calling SetObject again does not duplicate events. With no
            ' device events the list stays empty.
            SpecialDayEvents.Clear()

            If m_BacnetObject.ExceptionSchedule.SpecialEvents.Count <= 0 Then Return

            For Each evt As Braretix.Network.Data.Bacnet.SpecialEvent In m_BacnetObject.ExceptionSchedule.SpecialEvents
                SpecialDayEvents.Add(New BacnetIPSpecialEvent(Me, evt))
            Next
        End Sub

        ''' <summary>
        ''' Save schedule object
        ''' </summary>
        Friend Sub Save()
            ' The message shows a 1-based number, so Index 0 appears as schedule 1.
            If m_BacnetObject Is Nothing Then Throw New InvalidOperationException(String.Format("Schedule {0} is missing from device", Index + 1))

            ' Special events are converted before any property is touched, so a conversion failure
            ' leaves the device object unmodified.
            Dim specialEvents As Braretix.Network.Data.Bacnet.SpecialEvent() = GetBacnetSpecialEventToWrite()

            ' Updates the name
            m_BacnetObject.ObjectNameProperty.Value = Name
            m_BacnetObject.Name = Name

            ' Updates the Effective period 
            m_BacnetObject.EffectivePeriod = EffectivePeriod
            ' Each property is saved on its own. If a later save throws, the earlier ones stay
            ' written on the device.
            m_BacnetObject.EffectivePeriodProperty.Save(True)

            ' Updates the exception schedule calendar
            m_BacnetObject.ExceptionSchedule.SpecialEvents.Clear()

            ' The device list is always cleared first, so an empty SpecialDayEvents removes all
            ' exceptions on the device.
            If specialEvents.Length > 0 Then
                m_BacnetObject.ExceptionSchedule.SpecialEvents.AddRange(specialEvents)
            End If

            m_BacnetObject.ExceptionScheduleProperty.Save(True)

            'Update Weekly schedule 
            m_BacnetObject.WeeklySchedule = CType(WeekSchedule, BacnetIPWeekSchedule).GetBacnetObjectToWrite(TypeCode)
            ' The week schedule model builds the device weekly schedule for the current TypeCode.
            m_BacnetObject.WeeklyScheduleProperty.Save(True)

            'Write enumeration associated with schedule value if not standard schedule
            If TypeCode = ScheduleType.Enumerated OrElse TypeCode = ScheduleType.Boolean Then WriteEnumerationProperty()

            ' Updates the defaultValue
            If String.IsNullOrEmpty(DefaultValue) Then
                ' An empty default is sent as Nothing, which clears the device default.
                m_BacnetObject.ScheduleDefault = Nothing
            ElseIf TypeCode = ScheduleType.Boolean Then
                ' Any nonzero number stores True, so "1" becomes True and "0" False.
                m_BacnetObject.ScheduleDefault = CInt(DefaultValue) <> 0
            Else
                ' Float and other types send the default object as held, with no conversion.
                m_BacnetObject.ScheduleDefault = DefaultValue
            End If
            m_BacnetObject.ScheduleDefaultProperty.Save(True)

            ' Names are written after the exception schedule so that their order and count follow
            ' the events just saved.
            WriteSpecialEventNames()
        End Sub

        ' Return a ObjectPropertyCollection(Of BacnetIPStringValue) from the schedule valuetype
        Private Function GetEnumerationList() As ObjectPropertyCollection(Of BacnetIPStringValue)
            ' Enum.GetValues throws when Type is not an enumeration. Callers either check
            ' Type.IsEnum or, as in Save, call this from inside a Try.
            Dim value As New ObjectPropertyCollection(Of BacnetIPStringValue)

            ' For Boolean, the member with value 0 is the false label and any nonzero member is
            ' the true label, with the last one winning. With {Off=0, On=1} the result is [("On",
            ' True), ("Off", False)]. If either label is missing, an empty collection is returned.
            If TypeCode = ScheduleType.Boolean Then
                Dim trueName As Object = Nothing
                Dim falseName As Object = Nothing

                For Each name As Object In System.Enum.GetValues(Type)
                    If CInt(name) = 0 Then
                        falseName = name
                    Else
                        trueName = name
                    End If
                Next
                If trueName Is Nothing OrElse falseName Is Nothing Then Return value

                value.Add(New BacnetIPStringValue(trueName) With {.String = Tool.Enum.GetEnumDisplayName(trueName), .Value = True})
                value.Add(New BacnetIPStringValue(falseName) With {.String = Tool.Enum.GetEnumDisplayName(falseName), .Value = False})
            Else
                ' Other enumerations give one entry per member, in Enum.GetValues order, and keep
                ' the member itself as Value until GetEnumerationValues converts it.
                For Each name As Object In System.Enum.GetValues(Type)
                    value.Add(New BacnetIPStringValue(name) With {.String = Tool.Enum.GetEnumDisplayName(name), .Value = name})
                Next
            End If
            Return value
        End Function

        ' Return the SpecialEvent collection from the typeschedule
        Private Function GetBacnetSpecialEventToWrite() As Braretix.Network.Data.Bacnet.SpecialEvent()
            ' One device event per model event, in list order, encoded for the current TypeCode.
            Dim specialEvents As New List(Of Braretix.Network.Data.Bacnet.SpecialEvent)

            For Each spe As BacnetIPSpecialEvent In SpecialDayEvents
                specialEvents.Add(spe.GetBacnetObjectToWrite(TypeCode))
            Next

            Return specialEvents.ToArray()
        End Function

        ''' <summary>
        ''' Returns the schedule Types supported by this device
        ''' </summary>
        Public Shared Function GetSupportScheduleTypes() As ScheduleType()
            ' Four types are offered. Integer types are absent, although WriteData maps them to
            ' the multistate code.
            Return {ScheduleType.Boolean, ScheduleType.Null, ScheduleType.Float, ScheduleType.Enumerated}
        End Function

        ''' <summary>
        ''' Gets a default instance of the xml representation of a schedule object.
        ''' </summary>
        ''' <param name="index">The schedule index</param>
        Public Shared Function GetDefaultDatabaseXml(index As Integer) As String
            ' Loading an empty string gives the default content for this index, which is then
            ' written out with the True flag of ToXml.
            Dim scheduleValue As New BacnetIPSchedule(index)
            scheduleValue.LoadXml(String.Empty, False, False)
            Return scheduleValue.ToXml(True)
        End Function

        ''' <summary>
        ''' Transform an xml string from the shared file format to the device file format
        ''' </summary>
        Public Shared Function TransformDatabaseXmlToDeviceXml(xml As String) As String
            ' CheckError runs on the loaded data before any device text is formed, for both the
            ' XML and JSON transforms.
            Dim scheduleValue As New BacnetIPSchedule(0)
            scheduleValue.LoadXml(xml, False, True)
            scheduleValue.CheckError()
            Return scheduleValue.WriteScheduleDeviceFormatXml
        End Function

        ''' <summary>
        ''' Transform an xml string from the shared file format to the device json format
        ''' </summary>
        Public Shared Function TransformDatabaseXmlToDeviceJson(xml As String) As String
            Dim scheduleValue As New BacnetIPSchedule(0)
            scheduleValue.LoadXml(xml, False, True)
            scheduleValue.CheckError()
            Return scheduleValue.ToJson
        End Function

        Private Function WriteScheduleDeviceFormatXml() As String
            Dim xmlDoc As New System.Xml.XmlDocument()

            ' The schedule type's numeric value is reinterpreted as an AsnPrimitiveType, and that
            ' member's name becomes the primitiveType attribute on every value element.
            Dim primitiveType As AsnPrimitiveType = TypeCode
            Dim primitive As String = primitiveType.ToString()
            Dim scheduleNode As System.Xml.XmlElement = xmlDoc.CreateElement(ScheduleKey)
            xmlDoc.AppendChild(scheduleNode)

            ' Stays empty for non-enumeration types, which makes the node writers emit the raw
            ' value text instead of looking up state text.
            Dim enumerationValues As New Dictionary(Of String, BacnetIPStringValue)

            ' Boolean keeps lowercase "true"/"false" text, while enumerated values become
            ' integers.
            If Type.IsEnum Then enumerationValues = GetEnumerationValues(TypeCode <> ScheduleType.Boolean)

            ' The call order fixes the element order: EffectivePeriod, ExceptionSchedule,
            ' WeeklySchedule, ScheduleDefault, ScheduleStateText, then ExceptionScheduleName.
            WriteEffectivePeriodXmlNode(scheduleNode, Me)
            WriteSpecialEventXmlNodes(scheduleNode, Me, primitive, enumerationValues)
            WriteWeeklyScheduleXmlNode(scheduleNode, Me, primitive, enumerationValues)
            WriteScheduleDefaultXmlNode(scheduleNode, Me, primitive, enumerationValues)
            WriteEnumerationXmlNode(scheduleNode, Me, primitive, enumerationValues)
            WriteSpecialEventNamesXmlNode(scheduleNode, GetSpecialEventNames())

            ' The document is returned as indented text through an XmlTextWriter over a
            ' StringWriter.
            Using sw = New System.IO.StringWriter()
                Using tx As New System.Xml.XmlTextWriter(sw)
                    tx.Formatting = System.Xml.Formatting.Indented
                    xmlDoc.WriteTo(tx)
                    Return sw.ToString()
                End Using
            End Using
        End Function

        ''' <summary>
        ''' Keys are the member names (e.g. "On"). Each value is rewritten to its device form: an
        ''' integer such as 1, or lowercase text such as "true". GetEnumerationList builds new
        ''' entries on every call, so this rewrite never reaches another caller's list.
        ''' </summary>
        Private Function GetEnumerationValues(setToNumeric As Boolean) As Dictionary(Of String, BacnetIPStringValue)
            Dim value As New Dictionary(Of String, BacnetIPStringValue)

            For Each stringValue As BacnetIPStringValue In GetEnumerationList()
                value.Item(stringValue.GetOrigineObject().ToString()) = stringValue
                If setToNumeric Then
                    stringValue.Value = CInt(stringValue.Value)
                Else
                    stringValue.Value = stringValue.Value.ToString().ToLower()
                End If
            Next

            Return value
        End Function

        Private Sub WriteEffectivePeriodXmlNode(node As System.Xml.XmlNode, obj As BacnetIPSchedule)
            ' Effective-period formatting is delegated to DateRange under the element name
            ' "EffectivePeriod".
            DateRange.WriteDeviceFormatDateRangeXmlNode(obj.EffectivePeriod, node, "EffectivePeriod")
        End Sub

        Private Sub WriteScheduleDefaultXmlNode(node As System.Xml.XmlNode, obj As BacnetIPSchedule, primitive As String, values As Dictionary(Of String, BacnetIPStringValue))
            Dim scheduleDefaultElement As System.Xml.XmlElement = Text.AddXmlNode(node, "ScheduleDefault", Nothing)
            ' An empty default is marked with primitiveType "Null" and given no text.
            scheduleDefaultElement.SetAttribute("primitiveType", If(String.IsNullOrEmpty(obj.DefaultValue), "Null", primitive))

            If String.IsNullOrEmpty(obj.DefaultValue) Then Return

            ' With state text, the default's member name is looked up. For {Off=0, On=1}, a
            ' default of On writes "1", and a boolean default writes "true". The default must be
            ' one of the listed members.
            If values.Count > 0 Then
                scheduleDefaultElement.InnerText = CStr(values.Item(obj.DefaultValue.ToString()).Value)
            Else
                scheduleDefaultElement.InnerText = obj.DefaultValue.ToString()
            End If
        End Sub

        Private Sub WriteWeeklyScheduleXmlNode(node As System.Xml.XmlNode, obj As BacnetIPSchedule, primitypeType As String, values As Dictionary(Of String, BacnetIPStringValue))
            Dim weeklyScheduleElement As System.Xml.XmlElement = Text.AddXmlNode(node, "WeeklySchedule", Nothing)

            ' Keyed by weekday, so the week schedule must hold exactly one daily schedule per day.
            ' A repeat fails on Add and a missing day fails on the lookup below.
            Dim weekdailySchedules As New Dictionary(Of DayOfWeek, DailySchedule)
            For Each dailySchedule As DailySchedule In obj.WeekSchedule.DaySchedules
                weekdailySchedules.Add(dailySchedule.Index, dailySchedule)
            Next

            ' Device XML lists days Monday to Sunday. The JSON writer uses Sunday to Saturday
            ' instead.
            For Each day As DayOfWeek In {DayOfWeek.Monday, _
                                          DayOfWeek.Tuesday, _
                                          DayOfWeek.Wednesday, _
                                          DayOfWeek.Thursday, _
                                          DayOfWeek.Friday, _
                                          DayOfWeek.Saturday, _
                                          DayOfWeek.Sunday}
                Dim dailySchedulevalue As DailySchedule = weekdailySchedules(day)

                Dim dailyElement As System.Xml.XmlElement = Text.AddXmlNode(weeklyScheduleElement, "DailySchedule", Nothing)

                ' Add TimeValues
                For Each timeValue As Braretix.Network.Data.Bacnet.TimeValue In dailySchedulevalue.DaySchedule
                    AddTimeValueXmlNode(timeValue, dailyElement, primitypeType, values)
                Next
            Next
        End Sub

        Private Sub AddTimeValueXmlNode(value As Braretix.Network.Data.Bacnet.TimeValue, parentNode As System.Xml.XmlElement, primitive As String, values As Dictionary(Of String, BacnetIPStringValue))
            Dim valueText As String = String.Empty
            Dim scheduleValue As TimeValue = CType(value, TimeValue)
            Dim timeValueElement As System.Xml.XmlElement = Text.AddXmlNode(parentNode, "TimeValue", Nothing)

            ' End-of-period entries get no text, and their Value element is marked "Null". Without
            ' state text, a value is lowercased, so True becomes "true" and 21.5 stays "21.5".
            If Not scheduleValue.EndOfPeriod Then
                If values.Count = 0 Then
                    valueText = value.Value.ToString().ToLower()
                Else
                    valueText = CStr(values.Item(value.Value.ToString()).Value)
                End If
            End If

            ' In case of On/False values, BACnet specifications needs values to be lowercase before sending the message
            Text.AddXmlNode(timeValueElement, "Time", TimeInfo.GetDeviceFormatTimeText(value))
            ' Empty text produces a Value element without content, and primitiveType still tells a
            ' null transition apart from a typed one.
            Text.AddXmlNode(timeValueElement, "Value", If(String.IsNullOrEmpty(valueText), Nothing, valueText)).SetAttribute("primitiveType", If(scheduleValue.EndOfPeriod, "Null", primitive))
        End Sub

        Private Sub WriteSpecialEventXmlNodes(node As System.Xml.XmlNode, obj As BacnetIPSchedule, primitiveType As String, values As Dictionary(Of String, BacnetIPStringValue))
            Dim exceptionScheduleElement As System.Xml.XmlElement = Text.AddXmlNode(node, "ExceptionSchedule", Nothing)

            For Each se As SpecialEvent In obj.SpecialDayEvents

                ' Create ans add an Special event node
                Dim specialEventElement As System.Xml.XmlElement = Text.AddXmlNode(exceptionScheduleElement, "SpecialEvent", Nothing)

                ' A calendar reference takes precedence and is written as "Calendar," plus the
                ' instance, e.g. "Calendar,3". Otherwise only the first non-null of date, date
                ' range or week-and-day is written.
                If se.Period.CalendarReference IsNot Nothing Then
                    Text.AddXmlNode(specialEventElement, "CalendarReference", $"Calendar,{se.Period.CalendarReference.InstanceId}")
                ElseIf se.Period.CalendarEntry IsNot Nothing Then
                    Dim calendarEntryElement As System.Xml.XmlElement = Text.AddXmlNode(specialEventElement, "CalendarEntry", Nothing)

                    Select Case True
                        Case se.Period.CalendarEntry.Date IsNot Nothing
                            Text.AddXmlNode(calendarEntryElement, "Date", DateInfo.GetDeviceFormatDateText(se.Period.CalendarEntry.Date))

                        Case se.Period.CalendarEntry.DateRange IsNot Nothing
                            DateRange.WriteDeviceFormatDateRangeXmlNode(se.Period.CalendarEntry.DateRange, calendarEntryElement, "DateRange")

                        Case se.Period.CalendarEntry.WeekNDay IsNot Nothing
                            se.Period.CalendarEntry.WeekNDay = se.Period.CalendarEntry.WeekNDay
                            Dim monthElement As System.Xml.XmlElement = calendarEntryElement
                            Dim name As String = "WeekNday"
                            ' Each part is the member name, with "Any" replaced by "***". Month
                            ' and weekday are cut to three letters, so members named January, Any
                            ' and Monday give "Jan,***,Mon".
                            Dim value As String = $"{GetAnyDeviceFormatText(se.Period.CalendarEntry.WeekAndDay.Month.ToString()).Substring(0, 3)},{GetAnyDeviceFormatText(se.Period.CalendarEntry.WeekAndDay.Week.ToString())},{GetAnyDeviceFormatText(se.Period.CalendarEntry.WeekAndDay.DayOfWeek.ToString()).Substring(0, 3)}"

                            Text.AddXmlNode(monthElement, name, value)
                    End Select
                End If

                Dim calendarValuesElement As System.Xml.XmlElement = Text.AddXmlNode(specialEventElement, "ListOfTimeValues", Nothing)

                ' Add TimeValues
                For Each timeValue As Braretix.Network.Data.Bacnet.TimeValue In se.ListOfTimeValues
                    AddTimeValueXmlNode(timeValue, calendarValuesElement, primitiveType, values)
                Next
                ' The priority follows the time values in each SpecialEvent element.
                Text.AddXmlNode(specialEventElement, "EventPriority", CStr(se.EventPriority))
            Next
        End Sub

        ''' <summary>
        ''' The state-text entries come from the dictionary, whose values GetEnumerationValues has
        ''' already converted to device form.
        ''' </summary>
        Private Sub WriteEnumerationXmlNode(node As System.Xml.XmlNode, obj As BacnetIPSchedule, primitive As String, values As Dictionary(Of String, BacnetIPStringValue))
            If Not obj.Type.IsEnum Then Return
            Dim enumerationListElement As System.Xml.XmlElement = Text.AddXmlNode(node, "ScheduleStateText", Nothing)
            obj.GetEnumerationList()

            For Each stringValue As BacnetIPStringValue In values.Values
                Dim enumerationItemElement As System.Xml.XmlElement = Text.AddXmlNode(enumerationListElement, "StringValue", Nothing)

                Text.AddXmlNode(enumerationItemElement, "String", stringValue.String)
                Text.AddXmlNode(enumerationItemElement, "Value", CStr(stringValue.Value)).SetAttribute("primitiveType", primitive)
            Next
        End Sub

        Private Sub WriteSpecialEventNamesXmlNode(node As System.Xml.XmlNode, values As ObjectPropertyCollection(Of String))
            ' The ExceptionScheduleName element is left out entirely when there are no special
            ' events.
            If values Is Nothing OrElse values.Count = 0 Then Return
            Dim specialEventNamesElement As System.Xml.XmlElement = Text.AddXmlNode(node, "ExceptionScheduleName", Nothing)
            For Each value As String In values
                Text.AddXmlNode(specialEventNamesElement, "CharacterString", value)
            Next
        End Sub

        ''' <summary>
        ''' Turns the wildcard member name "Any" into "***". Any other text passes through
        ''' unchanged.
        ''' </summary>
        Private Function GetAnyDeviceFormatText(value As String) As String
            If value = "Any" Then
                Return "***"
            End If
            Return value
        End Function

#End Region

#Region " Json Format "

        ''' <summary>
        ''' Builds the device JSON as a single object and returns its indented text.
        ''' </summary>
        Public Function ToJson() As String
            Dim scheduleValueNode As New Newtonsoft.Json.Linq.JObject()
            WriteToJsonNode(scheduleValueNode)
            Return scheduleValueNode.ToString()
        End Function

        ''' <summary>
        ''' The call order fixes the key order: type, effective-period, schedule-state-text
        ''' (enumerations only), schedule-default, special-events, weekly-schedule.
        ''' </summary>
        Public Sub WriteToJsonNode(node As Newtonsoft.Json.Linq.JObject)
            WriteScheduleTypeJsonNode(node)
            WriteEffectivePeriodJsonNode(node)
            WriteEnumerationValuesJsonNode(node)
            WriteDefaultValueJsonNode(node)

            WriteSpecialEventsJsonNode(node)
            WriteWeeklyScheduleJsonNode(node)
        End Sub

        Private Sub WriteScheduleTypeJsonNode(scheduleValueNode As Newtonsoft.Json.Linq.JObject)
            ' Uses the display name attribute of TypeCode. The null-conditional writes a JSON null
            ' when the attribute is absent.
            scheduleValueNode.Add(New Newtonsoft.Json.Linq.JProperty("type", Attribute.GetDisplayNameAttribute(TypeCode)?.DisplayName))
        End Sub

        Private Sub WriteEffectivePeriodJsonNode(scheduleValueNode As Newtonsoft.Json.Linq.JObject)
            Dim effectivePeriodValue As New Newtonsoft.Json.Linq.JObject()
            Dim effectivePeriodProperty As New Newtonsoft.Json.Linq.JProperty("effective-period", effectivePeriodValue)

            DateRange.WriteDeviceFormatDateRangeJsonNode(effectivePeriodValue, EffectivePeriod)

            scheduleValueNode.Add(effectivePeriodProperty)
        End Sub

        ''' <summary>
        ''' Non-enumeration types write no state text at all.
        ''' </summary>
        Private Sub WriteEnumerationValuesJsonNode(scheduleValueNode As Newtonsoft.Json.Linq.JObject)
            If Not Type.IsEnum Then Return

            Dim enumerationValues As Dictionary(Of String, BacnetIPStringValue) = GetEnumerationValues(TypeCode <> ScheduleType.Boolean)

            Select Case TypeCode
                Case ScheduleType.Boolean
                    Dim stateArrayValue As New Newtonsoft.Json.Linq.JArray()

                    ' On False
                    Dim onFalseValue As New Newtonsoft.Json.Linq.JObject()
                    ' Boolean entries are always written false first, then true. The label is
                    ' found by CBool on the lowercase "false"/"true" text, and a missing label
                    ' becomes an empty string.
                    onFalseValue.Add(New Newtonsoft.Json.Linq.JProperty("string", If(enumerationValues.Values.FirstOrDefault(Function(s) Not CBool(s.Value))?.String, String.Empty)))
                    onFalseValue.Add(New Newtonsoft.Json.Linq.JProperty("value", False))
                    stateArrayValue.Add(onFalseValue)

                    ' On true
                    Dim onTrueValue As New Newtonsoft.Json.Linq.JObject()
                    onTrueValue.Add(New Newtonsoft.Json.Linq.JProperty("string", If(enumerationValues.Values.FirstOrDefault(Function(s) CBool(s.Value))?.String, String.Empty)))
                    onTrueValue.Add(New Newtonsoft.Json.Linq.JProperty("value", True))
                    stateArrayValue.Add(onTrueValue)

                    scheduleValueNode.Add(New Newtonsoft.Json.Linq.JProperty("schedule-state-text", stateArrayValue))

                Case ScheduleType.Enumerated
                    Dim stateArrayValue As New Newtonsoft.Json.Linq.JArray()

                    ' Enumerated entries carry the integer values set by GetEnumerationValues, in
                    ' dictionary order.
                    For Each enumerationValue As BacnetIPStringValue In enumerationValues.Values
                        Dim stateNode As New Newtonsoft.Json.Linq.JObject()
                        stateNode.Add(New Newtonsoft.Json.Linq.JProperty("string", enumerationValue.String))
                        stateNode.Add(New Newtonsoft.Json.Linq.JProperty("value", enumerationValue.Value))
                        stateArrayValue.Add(stateNode)
                    Next

                    scheduleValueNode.Add(New Newtonsoft.Json.Linq.JProperty("schedule-state-text", stateArrayValue))
            End Select
        End Sub

        ''' <summary>
        ''' Converts the default to a JSON number or boolean by type: "21.5" becomes 21.5 for Float,
        ''' "2" becomes 2 for Enumerated. An empty default writes JSON null.
        ''' </summary>
        Private Sub WriteDefaultValueJsonNode(scheduleValueNode As Newtonsoft.Json.Linq.JObject)
            If String.IsNullOrEmpty(DefaultValue) Then
                scheduleValueNode.Add(New Newtonsoft.Json.Linq.JProperty("schedule-default", Nothing))
            ElseIf TypeCode = ScheduleType.Float Then
                scheduleValueNode.Add(New Newtonsoft.Json.Linq.JProperty("schedule-default", CSng(DefaultValue)))
            ElseIf TypeCode = ScheduleType.Enumerated Then
                scheduleValueNode.Add(New Newtonsoft.Json.Linq.JProperty("schedule-default", CInt(DefaultValue)))
            ElseIf TypeCode = ScheduleType.Boolean Then
                scheduleValueNode.Add(New Newtonsoft.Json.Linq.JProperty("schedule-default", CBool(DefaultValue)))
            Else
                scheduleValueNode.Add(New Newtonsoft.Json.Linq.JProperty("schedule-default", DefaultValue.ToString()))
            End If
        End Sub

        ''' <summary>
        ''' Events are keyed "1", "2" and so on in list order. If no period case matches, the event
        ''' gets no name or period, only transitions and priority.
        ''' </summary>
        Private Sub WriteSpecialEventsJsonNode(scheduleValueNode As Newtonsoft.Json.Linq.JObject)
            Dim specialEventsValue As New Newtonsoft.Json.Linq.JObject()
            Dim specialEventsProperty As New Newtonsoft.Json.Linq.JProperty("special-events", specialEventsValue)

            Dim seIndex As Integer = 1
            For Each special As BacnetIPSpecialEvent In SpecialDayEvents

                Dim specialValueNode As New Newtonsoft.Json.Linq.JObject()
                Dim specialProperty As New Newtonsoft.Json.Linq.JProperty(CStr(seIndex), specialValueNode)

                ' Select Case True runs only the first branch whose condition holds. The
                ' null-conditional chains let an event with no period, or no calendar entry, fall
                ' through without throwing.
                Select Case True
                    ' Period: Calendar reference case
                    Case special.Period?.CalendarReference IsNot Nothing
                        specialValueNode.Add(New Newtonsoft.Json.Linq.JProperty("name", special.Name))

                        ' Period node
                        Dim periodNode As New Newtonsoft.Json.Linq.JObject()

                        periodNode.Add(New Newtonsoft.Json.Linq.JProperty("type", "CalendarReference"))

                        Dim objectIdentifierValue As New Newtonsoft.Json.Linq.JObject()
                        objectIdentifierValue.Add(New Newtonsoft.Json.Linq.JProperty("object-instance", special.Period.CalendarReference.InstanceId))
                        objectIdentifierValue.Add(New Newtonsoft.Json.Linq.JProperty("object-type", "Calendar"))

                        periodNode.Add(New Newtonsoft.Json.Linq.JProperty("object-identifier", objectIdentifierValue))

                        specialValueNode.Add(New Newtonsoft.Json.Linq.JProperty("period", periodNode))

                    Case special.Period?.CalendarEntry?.Date IsNot Nothing

                        specialValueNode.Add(New Newtonsoft.Json.Linq.JProperty("name", special.Name))

                        Dim periodNode As New Newtonsoft.Json.Linq.JObject()
                        periodNode.Add(New Newtonsoft.Json.Linq.JProperty("type", "Date"))

                        Dim dateValue As New Newtonsoft.Json.Linq.JObject()

                        DateInfo.WriteDeviceFormatDateJsonNode(dateValue, special.Period.CalendarEntry.Date)
                        periodNode.Add(New Newtonsoft.Json.Linq.JProperty("date", dateValue))
                        ' Adds the period node
                        specialValueNode.Add(New Newtonsoft.Json.Linq.JProperty("period", periodNode))

                    Case special.Period?.CalendarEntry?.DateRange IsNot Nothing

                        specialValueNode.Add(New Newtonsoft.Json.Linq.JProperty("name", special.Name))

                        Dim periodNode As New Newtonsoft.Json.Linq.JObject()
                        periodNode.Add(New Newtonsoft.Json.Linq.JProperty("type", "DateRange"))

                        Dim dateRangeValue As New Newtonsoft.Json.Linq.JObject()

                        DateRange.WriteDeviceFormatDateRangeJsonNode(dateRangeValue, special.Period.CalendarEntry.DateRange)
                        periodNode.Add(New Newtonsoft.Json.Linq.JProperty("date-range", dateRangeValue))

                        ' Adds the period node
                        specialValueNode.Add(New Newtonsoft.Json.Linq.JProperty("period", periodNode))

                    Case special.Period?.CalendarEntry?.WeekNDay IsNot Nothing

                        specialValueNode.Add(New Newtonsoft.Json.Linq.JProperty("name", special.Name))

                        Dim periodNode As New Newtonsoft.Json.Linq.JObject()
                        periodNode.Add(New Newtonsoft.Json.Linq.JProperty("type", "WeekAndDay"))

                        Dim weekAndDayValue As New Newtonsoft.Json.Linq.JObject()

                        WeekAndDayInfo.WriteDeviceFormatWeekAndDayJsonNode(weekAndDayValue, special.Period.CalendarEntry.WeekNDay)
                        periodNode.Add(New Newtonsoft.Json.Linq.JProperty("week-and-day", weekAndDayValue))

                        ' Adds the period node
                        specialValueNode.Add(New Newtonsoft.Json.Linq.JProperty("period", periodNode))

                End Select

                ' Set transitions
                WriteTransitionsJsonNode(specialValueNode, special.ListOfTimeValues)

                specialValueNode.Add(New Newtonsoft.Json.Linq.JProperty("event-priority", special.EventPriority))

                specialEventsValue.Add(specialProperty)

                seIndex += 1
            Next

            scheduleValueNode.Add(specialEventsProperty)
        End Sub

        ''' <summary>
        ''' An end-of-period entry is skipped when a valued entry has the same formatted time. A
        ''' null at 08:00 beside 21.5 at 08:00 writes only the 21.5. Keys count only written
        ''' transitions, so they stay contiguous.
        ''' </summary>
        Private Sub WriteTransitionsJsonNode(parentNode As Newtonsoft.Json.Linq.JObject, listOfTimeValues As ObjectPropertyCollection(Of Braretix.Network.Data.Bacnet.TimeValue))
            Dim transitionsValue As New Newtonsoft.Json.Linq.JObject()
            Dim transitionsProperty As New Newtonsoft.Json.Linq.JProperty("transitions", transitionsValue)

            Dim indexTransitions As Integer = 1
            For Each timeValue As TimeValue In listOfTimeValues
                If timeValue.EndOfPeriod AndAlso listOfTimeValues.OfType(Of TimeValue).Any(Function(tv)
                                                                                               If Not tv.EndOfPeriod Then
                                                                                                   Dim firsTimeText As String = TimeInfo.GetDeviceFormatTimeText(timeValue)
                                                                                                   Dim othersTimeText As String = TimeInfo.GetDeviceFormatTimeText(tv)
                                                                                                   Return String.Equals(firsTimeText, othersTimeText)
                                                                                               Else
                                                                                                   Return False
                                                                                               End If
                                                                                           End Function) Then Continue For

                Dim transitionValue As New Newtonsoft.Json.Linq.JObject()
                Dim transitionProperty As New Newtonsoft.Json.Linq.JProperty(CStr(indexTransitions), transitionValue)

                WriteTransitionJsonNode(transitionValue, timeValue)
                transitionsValue.Add(transitionProperty)

                indexTransitions += 1
            Next
            parentNode.Add(transitionsProperty)
        End Sub

        ''' <summary>
        ''' End-of-period entries are written with a JSON null value. Others go through
        ''' GetTransitionValue.
        ''' </summary>
        Private Sub WriteTransitionJsonNode(transitionValueNode As Newtonsoft.Json.Linq.JObject, timeValue As TimeValue)
            transitionValueNode.Add(New Newtonsoft.Json.Linq.JProperty("time", TimeInfo.GetDeviceFormatTimeText(timeValue)))

            If timeValue.EndOfPeriod Then
                transitionValueNode.Add(New Newtonsoft.Json.Linq.JProperty("value", Nothing))
            Else
                Dim formatedValue As Object = GetTransitionValue(timeValue)
                transitionValueNode.Add(New Newtonsoft.Json.Linq.JProperty("value", formatedValue))
            End If

        End Sub

        ''' <summary>
        ''' Casts the stored value to the JSON type for the schedule: Single for Float, Boolean for
        ''' Boolean, Integer for Enumerated. Other types pass through unchanged.
        ''' </summary>
        Private Function GetTransitionValue(timeValue As TimeValue) As Object
            Select Case TypeCode
                Case ScheduleType.Float
                    Return CSng(timeValue.Value)
                Case ScheduleType.Boolean
                    Return CBool(timeValue.Value)
                Case ScheduleType.Enumerated
                    Return CInt(timeValue.Value)
                Case Else
                    Return timeValue.Value
            End Select
        End Function

        ''' <summary>
        ''' Each weekday needs a BacnetIPDailySchedule. A missing one yields Nothing, and reading
        ''' its Index then fails.
        ''' </summary>
        Private Sub WriteWeeklyScheduleJsonNode(scheduleValueNode As Newtonsoft.Json.Linq.JObject)
            Dim weekScheduleValueNode As New Newtonsoft.Json.Linq.JObject()

            For Each day As DayOfWeek In {DayOfWeek.Sunday,
                                          DayOfWeek.Monday,
                                          DayOfWeek.Tuesday,
                                          DayOfWeek.Wednesday,
                                          DayOfWeek.Thursday,
                                          DayOfWeek.Friday,
                                          DayOfWeek.Saturday}
                WriteWeeklyScheduleDayJsonNode(weekScheduleValueNode, WeekSchedule.DaySchedules.OfType(Of BacnetIPDailySchedule).FirstOrDefault(Function(ds) ds.Index = day))
            Next

            scheduleValueNode.Add(New Newtonsoft.Json.Linq.JProperty("weekly-schedule", weekScheduleValueNode))
        End Sub

        Private Sub WriteWeeklyScheduleDayJsonNode(weeklyScheduleValueNode As Newtonsoft.Json.Linq.JObject, day As BacnetIPDailySchedule)
            Dim dayScheduleValueNode As New Newtonsoft.Json.Linq.JObject()
            ' The key is the lowercase day name, e.g. "monday".
            Dim dayScheduleProperty As New Newtonsoft.Json.Linq.JProperty(day.Index.ToString.ToLower, dayScheduleValueNode)

            WriteTransitionsJsonNode(dayScheduleValueNode, day.DaySchedule)
            weeklyScheduleValueNode.Add(dayScheduleProperty)
        End Sub

#End Region

#Region " Special events names "

        ' Reads the special names for bacnet Rev 9 Objects
        Private Sub ReadSpecialEventNames()
            ' If reading the names throws, the event names stay as AddSpecialEvents set them.
            Dim service As IBacnetService = m_BacnetObject.Device.GetService(Of IBacnetService)()

            Dim names As ObjectPropertyCollection(Of String) = Nothing

            Try
                names = CType(service.ReadObjectProperty(m_BacnetObject.ObjectIdentifier, SpecialEventNamesIdentifier, GetType(ObjectPropertyCollection(Of String))), ObjectPropertyCollection(Of String))
            Catch ex As Exception
                Return
            End Try

            SetSpecialEventNames(names)
        End Sub

        ' Write the special event names value to bacnet Rev 9 devices
        Private Sub WriteSpecialEventNames()
            Dim service As IBacnetService = m_BacnetObject.Device.GetService(Of IBacnetService)()

            Try
                ' Sends one name per special event in list order. Service failures are ignored.
                service.WriteObjectProperty(m_BacnetObject.ObjectIdentifier, SpecialEventNamesIdentifier, GetSpecialEventNames())
            Catch ex As Exception
            End Try
        End Sub

        Private Function GetSpecialEventNames() As ObjectPropertyCollection(Of String)
            Dim values As New ObjectPropertyCollection(Of String)

            For Each ev As BacnetIPSpecialEvent In SpecialDayEvents
                values.Add(ev.Name)
            Next

            Return values
        End Function

        ''' <summary>
        ''' Names are matched by position, and any surplus is ignored. Three names with two events
        ''' name only the first two. An empty or missing collection changes nothing.
        ''' </summary>
        Private Sub SetSpecialEventNames(values As ObjectPropertyCollection(Of String))
            If values Is Nothing OrElse values.Count = 0 Then Return

            For i As Integer = 0 To Math.Min(values.Count, SpecialDayEvents.Count) - 1
                CType(SpecialDayEvents(i), BacnetIPSpecialEvent).Name = values(i)
            Next
        End Sub

#End Region

    End Class

End Namespace
