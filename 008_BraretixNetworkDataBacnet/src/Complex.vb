' Models BACnet constructed values as classes whose fields are GenericBacnetProperty wrappers:
' recipients, action commands, log records, dates and times, scales and more. Asn attributes on
' each class and field declare whether it is a sequence or a choice, each member's context tag or
' position, and which members are optional. Most public properties unwrap the wrapper's Value.
' AccumulatorRecord, Error, ActionList and the *Property accessors of LogRecordDatum instead hand
' out the wrapper or list itself, so callers can test IsNull or change it in place. DateInfo and
' DateTime convert between BACnet dates, where 255 marks an unspecified field, and
' System.DateTime.
Imports Braretix.Network.Data.Bacnet.Asn
Imports Braretix.Shared.Serialization

''' <summary>
''' As documented in clause 23.2.2 Recipient
''' </summary>
<AsnChoice()> _
Public Class Recipient
   Inherits BacnetObject

   Sub New()
      MyBase.New()
   End Sub

   ''' <summary>
   ''' In this choice the context tag picks the alternative: tag 0 carries a device object
   ''' identifier, and tag 1 below carries a network address.
   ''' </summary>
   <AsnTagNumber(0)> _
   Private m_Device As New GenericBacnetProperty(Of ObjectIdentifier)(Me, "m_Device")
   Public Property Device() As ObjectIdentifier
      Get
         Return m_Device.Value
      End Get
      Set(value As ObjectIdentifier)
         m_Device.Value = value
      End Set
   End Property

   <AsnTagNumber(1)> _
   Private m_Address As New GenericBacnetProperty(Of Address)(Me, "m_Address")
   Public Property Address() As Address
      Get
         Return m_Address.Value
      End Get
      Set(value As Address)
         m_Address.Value = value
      End Set
   End Property

End Class

''' <summary>
''' As documented in clause 21
''' </summary>
<AsnSequence()> _
Public Class RecipientProcess
   Inherits BacnetObject

   Sub New()
      MyBase.New()
   End Sub

   ''' <summary>
   ''' Unlike Recipient, this is a sequence, so the nested Recipient choice at tag 0 and the process
   ''' identifier at tag 1 both belong to one value.
   ''' </summary>
   <AsnTagNumber(0)> _
   Private m_Recipient As New GenericBacnetProperty(Of Recipient)(Me, "m_Recipient")
   Public Property Recipient() As Recipient
      Get
         Return m_Recipient.Value
      End Get
      Set(value As Recipient)
         m_Recipient.Value = value
      End Set
   End Property

   <AsnTagNumber(1)> _
   Private m_ProcessIdentifier As New GenericBacnetProperty(Of UInteger)(Me, "m_ProcessIdentifier")
   Public Property ProcessIdentifier() As UInteger
      Get
         Return m_ProcessIdentifier.Value
      End Get
      Set(value As UInteger)
         m_ProcessIdentifier.Value = value
      End Set
   End Property

End Class

''' <summary>
''' This class does not derive from BacnetObject. Its tag attributes sit on read-only properties
''' that return the wrappers themselves, so callers read and set Timestamp.Value and the others
''' directly.
''' </summary>
<AsnSequence()> _
Public Class AccumulatorRecord
   ''' <summary>
   ''' DateTime here resolves to the BACnet DateTime class declared in this file, not
   ''' System.DateTime, which the file spells out with its System prefix.
   ''' </summary>
   Private m_Timestamp As New GenericBacnetProperty(Of DateTime)(Me, "Timestamp")
   <AsnTagNumber(0)> _
   Public ReadOnly Property Timestamp() As GenericBacnetProperty(Of DateTime)
      Get
         Return m_Timestamp
      End Get
   End Property

   Private m_PresentValue As New GenericBacnetProperty(Of UInteger)(Me, "PresentValue")
   <AsnTagNumber(1)> _
   Public ReadOnly Property PresentValue() As GenericBacnetProperty(Of UInteger)
      Get
         Return m_PresentValue
      End Get
   End Property

   Private m_AccumulatedValue As New GenericBacnetProperty(Of UInteger)(Me, "AccumulatedValue")
   <AsnTagNumber(2)> _
   Public ReadOnly Property AccumulatedValue() As GenericBacnetProperty(Of UInteger)
      Get
         Return m_AccumulatedValue
      End Get
   End Property

   Private m_AccumulatorStatus As New GenericBacnetProperty(Of AccumulatorStatus)(Me, "AccumulatorStatus")
   <AsnTagNumber(3)> _
   Public ReadOnly Property AccumulatorStatus() As GenericBacnetProperty(Of AccumulatorStatus)
      Get
         Return m_AccumulatorStatus
      End Get
   End Property

End Class

''' <summary>
''' As documented in clause 12.21 and 22.1.3.3.17 Command Procedure Annotations
''' </summary>
<AsnSequence()> _
Public Class ActionCommand
   Inherits BacnetObject

   Sub New()
      MyBase.New()
   End Sub

   <AsnTagNumber(0), AsnOptional()> _
   Private m_DeviceIdentifier As New GenericBacnetProperty(Of ObjectIdentifier)(Me, "m_DeviceIdentifier")
   Public Property DeviceIdentifier() As ObjectIdentifier
      Get
         Return m_DeviceIdentifier.Value
      End Get
      Set(value As ObjectIdentifier)
         m_DeviceIdentifier.Value = value
      End Set
   End Property

   ''' <summary>
   ''' Tags 1, 2 and 4 are required members: the target object, the property to write and the value
   ''' to write. Tags 0, 3, 5 and 6 may be left out.
   ''' </summary>
   <AsnTagNumber(1)> _
   Private m_ObjectIdentifier As New GenericBacnetProperty(Of ObjectIdentifier)(Me, "m_ObjectIdentifier")
   Public Property ObjectIdentifier() As ObjectIdentifier
      Get
         Return m_ObjectIdentifier.Value
      End Get
      Set(value As ObjectIdentifier)
         m_ObjectIdentifier.Value = value
      End Set
   End Property

   <AsnTagNumber(2)> _
   Private m_PropertyIdentifier As New GenericBacnetProperty(Of PropertyIdentifier)(Me, "m_PropertyIdentifier")
   Public Property PropertyIdentifier() As PropertyIdentifier
      Get
         Return m_PropertyIdentifier.Value
      End Get
      Set(value As PropertyIdentifier)
         m_PropertyIdentifier.Value = value
      End Set
   End Property

   ''' <summary>
   ''' This optional tag-3 member is exposed through PropertyArrayIndex as a signed Integer, so that
   ''' -1 can stand for an absent index.
   ''' </summary>
   <AsnTagNumber(3), AsnOptional()> _
   Private m_PropertyArrayIndex As New GenericBacnetProperty(Of UInteger)(Me, "m_PropertyArrayIndex")
   ''' <summary>
   ''' The getter returns -1 when the wrapper is null and the stored unsigned index otherwise. The
   ''' setter marks the wrapper null for any negative value instead of storing it. For example,
   ''' setting -5 and reading back gives -1, while setting 3 stores 3 and reads back 3.
   ''' </summary>
   Public Property PropertyArrayIndex() As Integer
      Get
         If m_PropertyArrayIndex.IsNull Then
            Return -1
         End If
         Return m_PropertyArrayIndex.Value
      End Get
      Set(value As Integer)
         If (value < 0) Then
            ' Set value to null (as definied by BACnet)   
            m_PropertyArrayIndex.IsNull = True
         Else
            m_PropertyArrayIndex.Value = value
         End If
      End Set
   End Property

   ''' <summary>
   ''' The value to write is an AnyValue, so this class does not fix what type of content is
   ''' written.
   ''' </summary>
   <AsnTagNumber(4)> _
   Private m_PropertyValue As New GenericBacnetProperty(Of AnyValue)(Me, "m_PropertyValue")
   Public Property PropertyValue() As AnyValue
      Get
         Return m_PropertyValue.Value
      End Get
      Set(value As AnyValue)
         m_PropertyValue.Value = value
      End Set
   End Property

   ''' <summary>
   ''' Priority and PostDelay are optional, yet their getters return the wrapper's Value directly,
   ''' with none of the -1 mapping used by PropertyArrayIndex.
   ''' </summary>
   <AsnTagNumber(5), AsnOptional()> _
   Private m_Priority As New GenericBacnetProperty(Of UInteger)(Me, "m_Priority")
   Public Property Priority() As UInteger
      Get
         Return m_Priority.Value
      End Get
      Set(value As UInteger)
         m_Priority.Value = value
      End Set
   End Property

   <AsnTagNumber(6), AsnOptional()> _
   Private m_PostDelay As New GenericBacnetProperty(Of UInteger)(Me, "m_PostDelay")
   Public Property PostDelay() As UInteger
      Get
         Return m_PostDelay.Value
      End Get
      Set(value As UInteger)
         m_PostDelay.Value = value
      End Set
   End Property

   ''' <summary>
   ''' QuitOnFailure and WriteSuccessful carry tags 7 and 8 without AsnOptional, so both are
   ''' required members of the sequence.
   ''' </summary>
   <AsnTagNumber(7)> _
   Private m_QuitOnFailure As New GenericBacnetProperty(Of Boolean)(Me, "m_QuitOnFailure")
   Public Property QuitOnFailure() As Boolean
      Get
         Return m_QuitOnFailure.Value
      End Get
      Set(value As Boolean)
         m_QuitOnFailure.Value = value
      End Set
   End Property

   <AsnTagNumber(8)> _
   Private m_WriteSuccessful As New GenericBacnetProperty(Of Boolean)(Me, "m_WriteSuccessful")
   Public Property WriteSuccessful() As Boolean
      Get
         Return m_WriteSuccessful.Value
      End Get
      Set(value As Boolean)
         m_WriteSuccessful.Value = value
      End Set
   End Property

End Class

''' <summary>
''' This class is not a BacnetObject. Its single tag-0 member is marked AsnSequenceOf and holds a
''' repeated list of ActionCommand entries.
''' </summary>
<AsnSequence()> _
Public Class ActionList

   ''' <summary>
   ''' The list is created once and never replaced. The read-only Action property returns this same
   ''' list, so callers add commands to it in place.
   ''' </summary>
   Private m_Action As New List(Of ActionCommand)
   <AsnTagNumber(0), AsnSequenceOf()> _
   Public ReadOnly Property Action() As List(Of ActionCommand)
      Get
         Return m_Action
      End Get
   End Property

End Class

''' <summary>
''' Represent a bitstring, using an enum template.
''' </summary>
''' <typeparam name="T">EventState, etc...</typeparam>
<Serializable()> _
Partial Public Class BitString(Of T As Structure)
   Inherits System.Collections.Generic.List(Of T)
   Implements System.Runtime.Serialization.ISerializable

   ''' <summary>
   ''' This empty constructor builds the list in code. The info/context constructor below rebuilds
   ''' it from serialized data.
   ''' </summary>
   Public Sub New()
   End Sub

   ''' <summary>
   ''' Reads the single "Values" string and splits it on semicolons, dropping empty pieces such as
   ''' one after a trailing separator. For an enum T, each piece goes through CInt and back to text
   ''' and is then parsed by numeric value, so "1;3;" yields the members whose values are 1 and 3.
   ''' Enum.Parse also accepts numbers that no member defines, so unknown bits survive as raw
   ''' values. A piece that is not numeric makes CInt throw.
   ''' </summary>
   Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
      Dim ListStr As String = info.GetString("Values")
      For Each s As String In ListStr.Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries)
         If GetType(T).IsEnum Then
            Me.Add(CType([Enum].Parse(GetType(T), CStr(CInt(s))), T))
         Else
            Me.Add(CType(CType(s, Object), T))
         End If
      Next
   End Sub
End Class

''' <summary>
''' As documented in clause 20.2.12, DateInfo contains all the informations about the date.
''' </summary>
<Serializable()> _
Public Class DateInfo
   Inherits Braretix.Shared.Serialization.SerializableObject

   Public ReadOnly Property Year() As Integer
      Get
         Return m_Year
      End Get
   End Property

   <XmlElementName("Year")> _
   Private m_Year As Integer

   Public ReadOnly Property Month() As Integer
      Get
         Return m_Month
      End Get
   End Property

   <XmlElementName("Month")> _
   Private m_Month As Integer

   Public ReadOnly Property Day() As Integer
      Get
         Return m_Day
      End Get
   End Property

   <XmlElementName("Day")> _
   Private m_Day As Integer

   Public ReadOnly Property DayOfWeek() As System.DayOfWeek
      Get
         Return m_DayOfWeek
      End Get
   End Property

   <XmlElementName("DayOfWeek")> _
   Private m_DayOfWeek As System.DayOfWeek

   ''' <summary>
   ''' Stores the parts as given, with no range checks. A 255 in Year, Month or Day marks an
   ''' unspecified field that ToSystemDate resolves, and Year may hold either a full year or an
   ''' offset from 1900. DayOfWeek is kept separately and is never compared with the date.
   ''' </summary>
   Public Sub New(ByVal year As Integer, ByVal month As Integer, ByVal day As Integer, ByVal dayOfWeek As System.DayOfWeek)
      Me.m_Year = year
      Me.m_Month = month
      Me.m_Day = day
      Me.m_DayOfWeek = dayOfWeek
   End Sub

   ''' <summary>
   ''' The default is 1 January of year 1, with Monday as the day of week.
   ''' </summary>
   Public Sub New()
      Me.New(1, 1, 1, System.DayOfWeek.Monday)
   End Sub

   ''' <summary>
   ''' This deserialization constructor hands info and context on to the SerializableObject base.
   ''' </summary>
   Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
   End Sub

   ''' <summary>
   ''' Copies the full four-digit year. For example, Tuesday 2024-03-05 becomes Year=2024, Month=3,
   ''' Day=5, DayOfWeek=Tuesday.
   ''' </summary>
   Public Shared Function FromSystemDate(ByVal systemDate As System.DateTime) As DateInfo
      Return New DateInfo(systemDate.Year, systemDate.Month, systemDate.Day, systemDate.DayOfWeek)
   End Function

   ''' <summary>
   ''' Create an equivalent System.DateTime object. (Attention: the day of week of the System.DateTime may not be the same than the bacnet day of week
   ''' because __Informative note: 1 January 1900 would appear to be a Monday. However, not all devices may use this value when calculating and storing odd and weekend dates.__)
   ''' </summary>
   Public Function ToSystemDate() As System.DateTime
      ' By default, 255 wildcards are replaced with today's year, month or day.
      Return ToSystemDate(True)
   End Function

   ''' <summary>
   ''' Chooses the year from three cases in order: 1900 or more is used as it is, 255 is the
   ''' wildcard, and anything else is an offset from 1900, so 124 becomes 2024. Because 255 is
   ''' tested before the offset branch, it never turns into 2155. When replaceWildcards is False
   ''' each wildcard becomes 1; when True it takes today's value.
   ''' </summary>
   Public Function ToSystemDate(replaceWildcards As Boolean) As System.DateTime
      ' Extract the year, if the year is 255, use the current system date.
      Dim theyear As Integer = 1
      If Me.Year >= 1900 Then
         theyear = Me.Year
      ElseIf Me.Year = 255 Then
         If replaceWildcards Then
            theyear = System.DateTime.Now.Year
         Else
            theyear = 1
         End If
      Else
         theyear = Me.Year + 1900
      End If

      ' Extract the month, if the month is 255, use the current system date.
      Dim themonth As Integer = 1
      If Me.Month = 255 Then
         If Not replaceWildcards Then
            themonth = 1
         Else
            themonth = System.DateTime.Now.Month
         End If
      Else
         themonth = Me.Month
      End If

      ' Extract the day, if the day is 255, use the current system date.
      Dim theday As Integer = 1
      If (Me.Day = 255) Then
         If Not replaceWildcards Then
            theday = 1
         Else
            theday = System.DateTime.Now.Day
         End If
      Else
         theday = Me.Day
      End If

      ' DayOfWeek is ignored here. A month or day outside the calendar that is not 255, such as
      ' month 13 or day 31 in April, makes the System.DateTime constructor throw
      ' ArgumentOutOfRangeException. So does a wildcard day filled with today's 31 next to a
      ' stored month of 2. With wildcards kept, an all-255 date gives 1 January of year 1.
      Return New System.DateTime(theyear, themonth, theday)
   End Function

   ''' <summary>
   ''' Prints the raw stored values, so wildcards show as 255.
   ''' </summary>
   Public Overrides Function ToString() As String
      Return String.Format("Year={0}, Month={1}, Day={2}, DayOfWeek={3}", m_Year, m_Month, m_Day, m_DayOfWeek.ToString())
   End Function

End Class

''' <summary>
''' As documented in clause 20.2.13 DateTime
''' </summary>
<Serializable()> _
<AsnSequence()> _
Public Class [DateTime]
   Inherits BacnetObject
   ''' <summary>
   ''' This field has no initializer: InitializeProperties creates the wrapper. NonSerialized keeps
   ''' it out of the runtime's field serialization.
   ''' </summary>
   <NonSerialized()> _
   <AsnMemberOrder(0)> _
   Private m_Date As GenericBacnetProperty(Of DateInfo)
   Public Property [Date]() As DateInfo
      Get
         Return m_Date.Value
      End Get
      Set(value As DateInfo)
         m_Date.Value = value
      End Set
   End Property

   <NonSerialized()> _
   <AsnMemberOrder(1)> _
   Private m_Time As GenericBacnetProperty(Of TimeInfo)
   Public Property Time() As TimeInfo
      Get
         Return m_Time.Value
      End Get
      Set(value As TimeInfo)
         m_Time.Value = value
      End Set
   End Property

   ''' <summary>
   ''' Calls the base parameterless constructor implicitly and does not create the wrappers itself.
   ''' </summary>
   Public Sub New()

   End Sub

   Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
   End Sub

   ''' <summary>
   ''' Creates the date and time wrappers. Until this has run, Date and Time would read through a
   ''' field that is Nothing.
   ''' </summary>
   Protected Overrides Sub InitializeProperties()
      m_Date = New GenericBacnetProperty(Of DateInfo)(Me, "m_Date")
      m_Time = New GenericBacnetProperty(Of TimeInfo)(Me, "m_Time")
   End Sub

   ''' <summary>
   ''' Create an equivalent System.DateTime object.
   ''' </summary>
   Public Function ToSystemDate() As System.DateTime
      ' By default, wildcards are replaced with the current values.
      Return ToSystemDate(True)
   End Function

   ''' <summary>
   ''' Create an equivalent System.DateTime object.
   ''' </summary>
   Public Function ToSystemDate(replaceWildcards As Boolean) As System.DateTime
      ' Collect the date info.
      Dim sysDate As System.DateTime = Me.Date.ToSystemDate(replaceWildcards)
      ' The same replaceWildcards flag goes to both parts. Only the hour, minute, second and
      ' millisecond of the time result are used below.
      Dim sysTime As System.DateTime = Me.Time.ToSystemDate(replaceWildcards)

      ' Merges the two parts. For example, a date that resolves to 2024-03-05 and a time that
      ' resolves to 14:30:15.250 give 2024-03-05 14:30:15.250, whatever calendar date the time
      ' conversion carried.
      Return New System.DateTime(sysDate.Year, sysDate.Month, sysDate.Day, sysTime.Hour, sysTime.Minute, sysTime.Second, sysTime.Millisecond)
   End Function

   ''' <summary>
   ''' Splits one System.DateTime into a DateInfo and a TimeInfo taken from the same instant.
   ''' </summary>
   Public Shared Function FromSystemDate(ByVal systemDate As System.DateTime) As [DateTime]
      Dim obj As New [DateTime]()
      obj.Date = DateInfo.FromSystemDate(systemDate)
      obj.Time = TimeInfo.FromSystemDate(systemDate)

      Return obj
   End Function

End Class

''' <summary>
''' As documented in clause 13.2.X (NotifyMembers, re-ordered to simplify the asn.1 resolution)
''' </summary>
<AsnSequence()> _
Public Class Destination
   Inherits BacnetObject

   Sub New()
      MyBase.New()
   End Sub

   ''' <summary>
   ''' Members carry AsnMemberOrder positions 0 to 6 instead of context tags, so each one is
   ''' identified by its place in the sequence.
   ''' </summary>
   <AsnMemberOrder(0)> _
   Private m_ValidDays As New GenericBacnetProperty(Of BitString(Of DaysOfWeek))(Me, "m_ValidDays")
   Public Property ValidDays() As BitString(Of DaysOfWeek)
      Get
         Return m_ValidDays.Value
      End Get
      Set(value As BitString(Of DaysOfWeek))
         m_ValidDays.Value = value
      End Set
   End Property

   ''' <summary>
   ''' FromTime and ToTime are separate TimeInfo values, and nothing here checks that FromTime comes
   ''' before ToTime.
   ''' </summary>
   <AsnMemberOrder(1)> _
   Private m_FromTime As New GenericBacnetProperty(Of TimeInfo)(Me, "m_FromTime")
   Public Property FromTime() As TimeInfo
      Get
         Return m_FromTime.Value
      End Get
      Set(value As TimeInfo)
         m_FromTime.Value = value
      End Set
   End Property

   <AsnMemberOrder(2)> _
   Private m_ToTime As New GenericBacnetProperty(Of TimeInfo)(Me, "m_ToTime")
   Public Property ToTime() As TimeInfo
      Get
         Return m_ToTime.Value
      End Get
      Set(value As TimeInfo)
         m_ToTime.Value = value
      End Set
   End Property

   ''' <summary>
   ''' This is the Recipient choice declared above, so it holds either a device identifier or an
   ''' address.
   ''' </summary>
   <AsnMemberOrder(3)> _
   Private m_Recipient As New GenericBacnetProperty(Of Recipient)(Me, "m_Recipient")
   Public Property Recipient() As Recipient
      Get
         Return m_Recipient.Value
      End Get
      Set(value As Recipient)
         m_Recipient.Value = value
      End Set
   End Property

   <AsnMemberOrder(4)> _
   Private m_ProcessIdentifier As New GenericBacnetProperty(Of UInteger)(Me, "m_ProcessIdentifier")
   Public Property ProcessIdentifier() As UInteger
      Get
         Return m_ProcessIdentifier.Value
      End Get
      Set(value As UInteger)
         m_ProcessIdentifier.Value = value
      End Set
   End Property

   <AsnMemberOrder(5)> _
   Private m_IssueConfirmedNotifications As New GenericBacnetProperty(Of Boolean)(Me, "m_IssueConfirmedNotifications")
   Public Property IssueConfirmedNotifications() As Boolean
      Get
         Return m_IssueConfirmedNotifications.Value
      End Get
      Set(value As Boolean)
         m_IssueConfirmedNotifications.Value = value
      End Set
   End Property

   <AsnMemberOrder(6)> _
   Private m_Transitions As New GenericBacnetProperty(Of BitString(Of EventTransitionBits))(Me, "m_Transitions")
   Public Property Transitions() As BitString(Of EventTransitionBits)
      Get
         Return m_Transitions.Value
      End Get
      Set(value As BitString(Of EventTransitionBits))
         m_Transitions.Value = value
      End Set
   End Property

End Class

''' <summary>
''' As documented in clause 20.2.14 Error
''' </summary>
<AsnSequence()> _
Public Class [Error]

   ''' <summary>
   ''' This class is not a BacnetObject. Both members are ordered by position and handed out as
   ''' wrappers, so callers read and set ErrorClass.Value and ErrorCode.Value.
   ''' </summary>
   Private m_ErrorClass As New GenericBacnetProperty(Of ErrorClass)(Me, "ErrorClass")
   <AsnMemberOrder(0)> _
   Public ReadOnly Property ErrorClass() As GenericBacnetProperty(Of ErrorClass)
      Get
         Return m_ErrorClass
      End Get
   End Property

   Private m_ErrorCode As New GenericBacnetProperty(Of ErrorCode)(Me, "ErrorCode")
   <AsnMemberOrder(1)> _
   Public ReadOnly Property ErrorCode() As GenericBacnetProperty(Of ErrorCode)
      Get
         Return m_ErrorCode
      End Get
   End Property

End Class

''' <summary>
''' As documented in clause 12.25.14 Log-Record
''' </summary>
<AsnSequence()> _
Public Class LogRecord
   Inherits BacnetObject

   Sub New()
      MyBase.New()
   End Sub

   ''' <summary>
   ''' Tag 0 holds the BACnet DateTime class from this file. Tags 0 and 1 are required, and the
   ''' tag-2 status flags are optional.
   ''' </summary>
   <AsnTagNumber(0)> _
   Private m_Timestamp As New GenericBacnetProperty(Of DateTime)(Me, "m_Timestamp")
   Public Property Timestamp() As DateTime
      Get
         Return m_Timestamp.Value
      End Get
      Set(value As DateTime)
         m_Timestamp.Value = value
      End Set
   End Property

   ''' <summary>
   ''' LogRecordDatum is a choice, so the datum carries one of its eleven tagged alternatives.
   ''' </summary>
   <AsnTagNumber(1)> _
   Private m_LogDatum As New GenericBacnetProperty(Of LogRecordDatum)(Me, "m_LogDatum")
   Public Property LogDatum() As LogRecordDatum
      Get
         Return m_LogDatum.Value
      End Get
      Set(value As LogRecordDatum)
         m_LogDatum.Value = value
      End Set
   End Property

   <AsnTagNumber(2), AsnOptional()> _
   Private m_StatusFlags As New GenericBacnetProperty(Of BitString(Of StatusFlags))(Me, "m_StatusFlags")
   Public Property StatusFlags() As BitString(Of StatusFlags)
      Get
         Return m_StatusFlags.Value
      End Get
      Set(value As BitString(Of StatusFlags))
         m_StatusFlags.Value = value
      End Set
   End Property

End Class

''' <summary>
''' This class cannot be tagged as Serializable
''' </summary>
<AsnChoice()> _
Public Class LogRecordDatum
   Inherits BacnetObject

   Sub New()
      MyBase.New()
   End Sub

   ''' <summary>
   ''' Each alternative, tags 0 to 10, has its own wrapper. GetActiveProperty below finds which one
   ''' is set; there is no separate selector field.
   ''' </summary>
   <AsnTagNumber(0)> _
   Private m_LogStatus As New GenericBacnetProperty(Of BitString(Of LogStatus))(Me, "m_LogStatus")
   Public Property LogStatus() As BitString(Of LogStatus)
      Get
         Return m_LogStatus.Value
      End Get
      Set(value As BitString(Of LogStatus))
         m_LogStatus.Value = value
      End Set
   End Property

   <AsnTagNumber(1)> _
   Private m_BooleanValue As New GenericBacnetProperty(Of Boolean)(Me, "m_BooleanValue")
   Public Property BooleanValue() As Boolean
      Get
         Return m_BooleanValue.Value
      End Get
      Set(value As Boolean)
         m_BooleanValue.Value = value
      End Set
   End Property

   <AsnTagNumber(2)> _
   Private m_RealValue As New GenericBacnetProperty(Of Single)(Me, "m_RealValue")
   Public Property RealValue() As Single
      Get
         Return m_RealValue.Value
      End Get
      Set(value As Single)
         m_RealValue.Value = value
      End Set
   End Property

   ''' <summary>
   ''' The value is stored as a UInteger but mapped to the Enumerated primitive, so the raw
   ''' enumeration number is carried without an enum type.
   ''' </summary>
   <AsnTagNumber(3), AsnMapToPrimitive(AsnPrimitiveType.Enumerated)> _
   Private m_EnumValue As New GenericBacnetProperty(Of UInteger)(Me, "m_EnumValue")
   Public Property EnumValue() As UInteger
      Get
         Return m_EnumValue.Value
      End Get
      Set(value As UInteger)
         m_EnumValue.Value = value
      End Set
   End Property

   <AsnTagNumber(4)> _
   Private m_UnsignedValue As New GenericBacnetProperty(Of UInteger)(Me, "m_UnsignedValue")
   Public Property UnsignedValue() As UInteger
      Get
         Return m_UnsignedValue.Value
      End Get
      Set(value As UInteger)
         m_UnsignedValue.Value = value
      End Set
   End Property

   <AsnTagNumber(5)> _
   Private m_SignedValue As New GenericBacnetProperty(Of Integer)(Me, "m_SignedValue")
   Public Property SignedValue() As Integer
      Get
         Return m_SignedValue.Value
      End Get
      Set(value As Integer)
         m_SignedValue.Value = value
      End Set
   End Property

   ''' <summary>
   ''' A BitString of Byte mapped to the BitString primitive, for bits that no enum describes.
   ''' </summary>
   <AsnTagNumber(6), AsnMapToPrimitive(AsnPrimitiveType.BitString)> _
   Private m_BitstringValue As New GenericBacnetProperty(Of BitString(Of Byte))(Me, "m_BitstringValue")
   Public Property BitstringValue() As BitString(Of Byte)
      Get
         Return m_BitstringValue.Value
      End Get
      Set(value As BitString(Of Byte))
         m_BitstringValue.Value = value
      End Set
   End Property

   <AsnTagNumber(7)> _
   Private m_NullValue As New GenericBacnetProperty(Of AnyValue)(Me, "m_NullValue")
   Public Property NullValue() As AnyValue
      Get
         Return m_NullValue.Value
      End Get
      Set(value As AnyValue)
         m_NullValue.Value = value
      End Set
   End Property

   <AsnTagNumber(8)> _
   Private m_Failure As New GenericBacnetProperty(Of [Error])(Me, "m_Failure")
   Public Property Failure() As [Error]
      Get
         Return m_Failure.Value
      End Get
      Set(value As [Error])
         m_Failure.Value = value
      End Set
   End Property

   <AsnTagNumber(9)> _
   Private m_TimeChange As New GenericBacnetProperty(Of Single)(Me, "m_TimeChange")
   Public Property TimeChange() As Single
      Get
         Return m_TimeChange.Value
      End Get
      Set(value As Single)
         m_TimeChange.Value = value
      End Set
   End Property

   <AsnTagNumber(10)> _
   Private m_AnyValue As New GenericBacnetProperty(Of AnyValue)(Me, "m_AnyValue")
   Public Property AnyValue() As AnyValue
      Get
         Return m_AnyValue.Value
      End Get
      Set(value As AnyValue)
         m_AnyValue.Value = value
      End Set
   End Property

   ''' <summary>
   ''' These accessors return the wrappers themselves, so callers can test IsNull or set a value
   ''' without going through the unwrapped properties.
   ''' </summary>
   Public ReadOnly Property LogStatusProperty() As GenericBacnetProperty(Of BitString(Of LogStatus))
      Get
         Return m_LogStatus
      End Get
   End Property
   Public ReadOnly Property BooleanValueProperty() As GenericBacnetProperty(Of Boolean)
      Get
         Return m_BooleanValue
      End Get
   End Property
   Public ReadOnly Property RealValueProperty() As GenericBacnetProperty(Of Single)
      Get
         Return m_RealValue
      End Get
   End Property
   Public ReadOnly Property EnumValueProperty() As GenericBacnetProperty(Of UInteger)
      Get
         Return m_EnumValue
      End Get
   End Property
   Public ReadOnly Property UnsignedValueProperty() As GenericBacnetProperty(Of UInteger)
      Get
         Return m_UnsignedValue
      End Get
   End Property
   Public ReadOnly Property SignedValueProperty() As GenericBacnetProperty(Of Integer)
      Get
         Return m_SignedValue
      End Get
   End Property
   Public ReadOnly Property BitstringValueProperty() As GenericBacnetProperty(Of BitString(Of [Byte]))
      Get
         Return m_BitstringValue
      End Get
   End Property
   Public ReadOnly Property NullValueProperty() As GenericBacnetProperty(Of AnyValue)
      Get
         Return m_NullValue
      End Get
   End Property
   Public ReadOnly Property FailureProperty() As GenericBacnetProperty(Of [Error])
      Get
         Return m_Failure
      End Get
   End Property
   Public ReadOnly Property TimeChangeProperty() As GenericBacnetProperty(Of Single)
      Get
         Return m_TimeChange
      End Get
   End Property
   Public ReadOnly Property AnyValueProperty() As GenericBacnetProperty(Of AnyValue)
      Get
         Return m_AnyValue
      End Get
   End Property


   ''' <summary>
   ''' Walks Me.Properties in the order it yields them and returns the first wrapper whose IsNull is
   ''' False, or Nothing when no alternative is set. If several are set, only the first one found is
   ''' returned.
   ''' </summary>
   Public Function GetActiveProperty() As BacnetProperty
      For Each p As BacnetProperty In Me.Properties
         If Not p.IsNull Then
            Return CType(p, BacnetProperty)
         End If
      Next
      Return Nothing
   End Function
End Class

''' <summary>
''' A sequence of two required unsigned values: the multiplier at tag 0 and the modulo divide at tag
''' 1.
''' </summary>
<Serializable()> _
<AsnSequence()> _
Public Class Prescale
   Inherits BacnetObject

   Sub New()
      MyBase.New()
   End Sub

   ''' <summary>
   ''' The base restores its state from info and context. Visual Basic then runs the field
   ''' initializers below after MyBase.New, so the NonSerialized wrappers are created fresh here
   ''' too.
   ''' </summary>
   Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
   End Sub

   <NonSerialized()> _
   <AsnTagNumber(0)> _
   Private m_Multiplier As New GenericBacnetProperty(Of UInteger)(Me, "m_Multiplier")
   Public Property Multiplier() As UInteger
      Get
         Return m_Multiplier.Value
      End Get
      Set(value As UInteger)
         m_Multiplier.Value = value
      End Set
   End Property

   <NonSerialized()> _
   <AsnTagNumber(1)> _
   Private m_ModuloDivide As New GenericBacnetProperty(Of UInteger)(Me, "m_ModuloDivide")
   Public Property ModuloDivide() As UInteger
      Get
         Return m_ModuloDivide.Value
      End Get
      Set(value As UInteger)
         m_ModuloDivide.Value = value
      End Set
   End Property

End Class

''' <summary>
''' A choice between a Single scale factor at tag 0 and an Integer scale factor at tag 1.
''' </summary>
<Serializable()> _
<AsnChoice()> _
Public Class Scale
   Inherits BacnetObject

   Sub New()
      MyBase.New()
   End Sub

   ''' <summary>
   ''' This follows the same pattern as Prescale: the NonSerialized wrappers are recreated by the
   ''' field initializers after MyBase.New(info, context) returns.
   ''' </summary>
   Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
   End Sub

   <NonSerialized()> _
   <AsnTagNumber(0)> _
   Private m_FloatScale As New GenericBacnetProperty(Of Single)(Me, "m_FloatScale")
   Public Property FloatScale() As Single
      Get
         Return m_FloatScale.Value
      End Get
      Set(value As Single)
         m_FloatScale.Value = value
      End Set
   End Property

   <NonSerialized()> _
   <AsnTagNumber(1)> _
   Private m_IntegerScale As New GenericBacnetProperty(Of Integer)(Me, "m_IntegerScale")
   Public Property IntegerScale() As Integer
      Get
         Return m_IntegerScale.Value
      End Get
      Set(value As Integer)
         m_IntegerScale.Value = value
      End Set
   End Property

End Class

''' <summary>
''' As documented in clause 7.3.1.9.2 and 22.2.1.2 
''' </summary>
<AsnSequence()> _
Public Class SessionKey
   Inherits BacnetObject

   Sub New()
      MyBase.New()
   End Sub

   ''' <summary>
   ''' The raw key bytes sit at position 0, followed by the peer's Address at position 1.
   ''' </summary>
   <AsnMemberOrder(0)> _
   Private m_SessionKey As New GenericBacnetProperty(Of Byte())(Me, "m_SessionKey")
   Public Property SessionKey() As Byte()
      Get
         Return m_SessionKey.Value
      End Get
      Set(value As Byte())
         m_SessionKey.Value = value
      End Set
   End Property

   <AsnMemberOrder(1)> _
   Private m_PeerAddress As New GenericBacnetProperty(Of Address)(Me, "m_PeerAddress")
   Public Property PeerAddress() As Address
      Get
         Return m_PeerAddress.Value
      End Get
      Set(value As Address)
         m_PeerAddress.Value = value
      End Set
   End Property
End Class

<AsnSequence()> _
Public Class SetpointReference
   Inherits BacnetObject

   Sub New()
      MyBase.New()
   End Sub

   ''' <summary>
   ''' The only member is optional, so a SetpointReference may carry no reference at all.
   ''' </summary>
   <AsnOptional(), AsnTagNumber(0)> _
   Private m_SetpointReference As New GenericBacnetProperty(Of ObjectPropertyReference)(Me, "m_SetpointReference")
   Public Property SetpointReference() As ObjectPropertyReference
      Get
         Return m_SetpointReference.Value
      End Get
      Set(value As ObjectPropertyReference)
         m_SetpointReference.Value = value
      End Set
   End Property
End Class
