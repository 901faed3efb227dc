' Models a schedule object as a set of GenericBacnetProperty wrapper fields, each carrying
' attributes for its property identifier, tag number, and flags such as optional or writable.
' Every field is exposed twice: once as its wrapper (the ...Property members) and once as a typed
' accessor that reads or writes the wrapper's Value. InitializeProperties creates all the wrappers
' after the base class's own, and every typed accessor dereferences a wrapper, so none of them may
' be used before that has run. GetScheduleType works out the primitive type of the values the
' schedule produces by checking the default value first, then the weekly schedule, then the
' exception schedule.
Imports Braretix.Network.Data.Bacnet.Asn
Imports Braretix.Shared.Properties

''' <summary>
''' Serializable is paired with the protected constructor taking SerializationInfo and
''' StreamingContext, which is the .NET pattern used to rebuild the object on deserialization.
''' </summary>
<Serializable()>
<AsnSequence()>
Public Class Schedule
	Inherits StandardBacnetObject

	''' <summary>
	''' Typed as Object rather than a fixed type, because the type of value the schedule produces
	''' varies; GetScheduleType is the member that works out which primitive type is in use.
	''' </summary>
	<PropertyIdentifier(Bacnet.PropertyIdentifier.PresentValue)>
	<AsnTagNumber(85)>
	Private m_PresentValue As GenericBacnetProperty(Of Object)

	Public ReadOnly Property PresentValueProperty As GenericBacnetProperty(Of Object)
		Get
			Return m_PresentValue
		End Get
	End Property

	''' <summary>
	''' Optional and marked ReadOnlyProperty(False), unlike PresentValue, which carries no
	''' ReadOnlyProperty attribute at all.
	''' </summary>
	<PropertyIdentifier(Bacnet.PropertyIdentifier.Description)>
	<AsnOptional()>
	<AsnTagNumber(28)>
	<ReadOnlyProperty(False)>
	Private m_Description As GenericBacnetProperty(Of String)

	Public ReadOnly Property DescriptionProperty As GenericBacnetProperty(Of String)
		Get
			Return m_Description
		End Get
	End Property

	''' <summary>
	''' Carries no AsnOptional attribute, so unlike Description it is declared as a required member
	''' of the sequence.
	''' </summary>
	<PropertyIdentifier(Bacnet.PropertyIdentifier.EffectivePeriod)>
	<AsnTagNumber(32)>
	Private m_EffectivePeriod As GenericBacnetProperty(Of DateRange)

	Public ReadOnly Property EffectivePeriodProperty As GenericBacnetProperty(Of DateRange)
		Get
			Return m_EffectivePeriod
		End Get
	End Property

	''' <summary>
	''' Optional, so it may be Nothing; GetScheduleType checks for that before calling
	''' GetTimeValueType on it.
	''' </summary>
	<PropertyIdentifier(Bacnet.PropertyIdentifier.WeeklySchedule)>
	<AsnTagNumber(123)>
	<ReadOnlyProperty(False)>
	<AsnOptional()>
	Private m_WeeklySchedule As GenericBacnetProperty(Of WeekSchedule)

	Public ReadOnly Property WeeklyScheduleProperty As GenericBacnetProperty(Of WeekSchedule)
		Get
			Return m_WeeklySchedule
		End Get
	End Property

	''' <summary>
	''' Also typed as Object. When it is not Nothing it is the first source GetScheduleType uses,
	''' ahead of both the weekly and exception schedules.
	''' </summary>
	<PropertyIdentifier(Bacnet.PropertyIdentifier.ScheduleDefault)>
	<AsnTagNumber(174)>
	<ReadOnlyProperty(False)>
	Private m_ScheduleDefault As GenericBacnetProperty(Of Object)

	Public ReadOnly Property ScheduleDefaultProperty As GenericBacnetProperty(Of Object)
		Get
			Return m_ScheduleDefault
		End Get
	End Property

	''' <summary>
	''' A sequence-of member that is optional. GetScheduleType reads it only as a last resort, when
	''' neither the default value nor the weekly schedule gives a type other than Null.
	''' </summary>
	<PropertyIdentifier(Bacnet.PropertyIdentifier.ExceptionSchedule)>
	<AsnTagNumber(38)>
	<ReadOnlyProperty(False)>
	<AsnSequenceOf()>
	<AsnOptional()>
	Private m_ExceptionSchedule As GenericBacnetProperty(Of ExceptionSchedule)

	Public ReadOnly Property ExceptionScheduleProperty As GenericBacnetProperty(Of ExceptionSchedule)
		Get
			Return m_ExceptionSchedule
		End Get
	End Property

	''' <summary>
	''' A sequence of device object property references, kept in an ObjectPropertyCollection. It has
	''' no AsnOptional or ReadOnlyProperty attribute.
	''' </summary>
	<PropertyIdentifier(Bacnet.PropertyIdentifier.ListOfObjectPropertyReferences)>
	<AsnTagNumber(54)>
	<AsnSequenceOf()>
	Private m_ListOfObjectPropertyReferences As GenericBacnetProperty(Of ObjectPropertyCollection(Of DeviceObjectPropertyReference))

	Public ReadOnly Property ListOfObjectPropertyReferencesProperty As GenericBacnetProperty(Of ObjectPropertyCollection(Of DeviceObjectPropertyReference))
		Get
			Return m_ListOfObjectPropertyReferences
		End Get
	End Property

	''' <summary>
	''' Held as a plain UInt32; no range is enforced on this field or on its typed setter.
	''' </summary>
	<PropertyIdentifier(Bacnet.PropertyIdentifier.PriorityForWriting)>
	<AsnTagNumber(88)>
	Private m_PriorityForWriting As GenericBacnetProperty(Of UInt32)

	Public ReadOnly Property PriorityForWritingProperty As GenericBacnetProperty(Of UInt32)
		Get
			Return m_PriorityForWriting
		End Get
	End Property

	<PropertyIdentifier(Bacnet.PropertyIdentifier.StatusFlags)>
	<AsnTagNumber(111)>
	Private m_StatusFlags As GenericBacnetProperty(Of BitString(Of StatusFlags))

	Public ReadOnly Property StatusFlagsProperty As GenericBacnetProperty(Of BitString(Of StatusFlags))
		Get
			Return m_StatusFlags
		End Get
	End Property

	<PropertyIdentifier(Bacnet.PropertyIdentifier.Reliability)>
	<AsnTagNumber(103)>
	Private m_Reliability As GenericBacnetProperty(Of Reliability)

	Public ReadOnly Property ReliabilityProperty As GenericBacnetProperty(Of Reliability)
		Get
			Return m_Reliability
		End Get
	End Property

	<PropertyIdentifier(Bacnet.PropertyIdentifier.OutOfService)>
	<AsnTagNumber(81)>
	Private m_OutOfService As GenericBacnetProperty(Of Boolean)

	Public ReadOnly Property OutOfServiceProperty As GenericBacnetProperty(Of Boolean)
		Get
			Return m_OutOfService
		End Get
	End Property

	''' <summary>
	''' The only field in this class marked ReadOnce, in addition to being optional.
	''' </summary>
	<ReadOnce()>
	<PropertyIdentifier(Bacnet.PropertyIdentifier.ProfileName)>
	<AsnTagNumber(168)>
	<AsnOptional()>
	Private m_ProfileName As GenericBacnetProperty(Of String)

	Public ReadOnly Property ProfileNameProperty As GenericBacnetProperty(Of String)
		Get
			Return m_ProfileName
		End Get
	End Property

	''' <summary>
	''' Unlike every field above it, this one and TimeToNextState carry no AsnTagNumber attribute,
	''' only a property identifier and AsnOptional.
	''' </summary>
	<PropertyIdentifier(Bacnet.PropertyIdentifier.ScheduleNextState)>
	<AsnOptional()>
	Private m_NextState As GenericBacnetProperty(Of Object)

	Public ReadOnly Property NextStateProperty As GenericBacnetProperty(Of Object)
		Get
			Return m_NextState
		End Get
	End Property

	<PropertyIdentifier(Bacnet.PropertyIdentifier.ScheduleTimeToNextState)>
	<AsnOptional()>
	Private m_TimeToNextState As GenericBacnetProperty(Of UInt32)

	Public ReadOnly Property TimeToNextStateProperty As GenericBacnetProperty(Of UInt32)
		Get
			Return m_TimeToNextState
		End Get
	End Property

	''' <summary>
	''' Overrides the base class to report that this object type supports change-of-value
	''' notifications.
	''' </summary>
	Public Overrides ReadOnly Property SupportsCovNotifications As Boolean
		Get
			Return True
		End Get
	End Property

	''' <summary>
	''' Each typed accessor from here on forwards straight to its wrapper's Value, with no checks.
	''' It throws NullReferenceException if the wrapper field has not yet been created by
	''' InitializeProperties.
	''' </summary>
	Public Property PresentValue As Object
		Get
			Return m_PresentValue.Value
		End Get
		Set(ByVal value As Object)
			m_PresentValue.Value = value
		End Set
	End Property

	Public Property Description As String
		Get
			Return m_Description.Value
		End Get
		Set(ByVal value As String)
			m_Description.Value = value
		End Set
	End Property

	Public Property EffectivePeriod As DateRange
		Get
			Return m_EffectivePeriod.Value
		End Get
		Set(ByVal value As DateRange)
			m_EffectivePeriod.Value = value
		End Set
	End Property

	Public Property WeeklySchedule As WeekSchedule
		Get
			Return m_WeeklySchedule.Value
		End Get
		Set(ByVal value As WeekSchedule)
			m_WeeklySchedule.Value = value
		End Set
	End Property

	Public Property ScheduleDefault As Object
		Get
			Return m_ScheduleDefault.Value
		End Get
		Set(ByVal value As Object)
			m_ScheduleDefault.Value = value
		End Set
	End Property

	''' <summary>
	''' Has no setter. A whole new exception schedule can only be assigned through
	''' ExceptionScheduleProperty.Value.
	''' </summary>
	Public ReadOnly Property ExceptionSchedule As ExceptionSchedule
		Get
			Return m_ExceptionSchedule.Value
		End Get
	End Property

	''' <summary>
	''' Also read-only at this level; replacing the collection has to go through
	''' ListOfObjectPropertyReferencesProperty.
	''' </summary>
	Public ReadOnly Property ListOfObjectPropertyReferences As ObjectPropertyCollection(Of DeviceObjectPropertyReference)
		Get
			Return m_ListOfObjectPropertyReferences.Value
		End Get
	End Property

	Public Property PriorityForWriting As UInt32
		Get
			Return m_PriorityForWriting.Value
		End Get
		Set(ByVal value As UInt32)
			m_PriorityForWriting.Value = value
		End Set
	End Property

	Public Property StatusFlags As BitString(Of StatusFlags)
		Get
			Return m_StatusFlags.Value
		End Get
		Set(ByVal value As BitString(Of StatusFlags))
			m_StatusFlags.Value = value
		End Set
	End Property

	Public Property Reliability As Reliability
		Get
			Return m_Reliability.Value
		End Get
		Set(ByVal value As Reliability)
			m_Reliability.Value = value
		End Set
	End Property

	Public Property OutOfService As Boolean
		Get
			Return m_OutOfService.Value
		End Get
		Set(ByVal value As Boolean)
			m_OutOfService.Value = value
		End Set
	End Property

	Public Property ProfileName As String
		Get
			Return m_ProfileName.Value
		End Get
		Set(ByVal value As String)
			m_ProfileName.Value = value
		End Set
	End Property

	Public Property NextState As Object
		Get
			Return m_NextState.Value
		End Get
		Set(ByVal value As Object)
			m_NextState.Value = value
		End Set
	End Property

	Public Property TimeToNextState As UInt32
		Get
			Return m_TimeToNextState.Value
		End Get
		Set(ByVal value As UInt32)
			m_TimeToNextState.Value = value
		End Set
	End Property

	''' <summary>
	''' Binds the object to its owning device and its object identifier; all setup is done by the
	''' base constructor.
	''' </summary>
	Public Sub New(ByVal owner As IDevice, ByVal identifier As ObjectIdentifier)
		MyBase.New(owner, identifier)
	End Sub

	Protected Sub New(ByVal info As Runtime.Serialization.SerializationInfo, ByVal context As Runtime.Serialization.StreamingContext)
		MyBase.New(info, context)
	End Sub

	''' <summary>
	''' The base properties are initialised first. Each wrapper receives this object and a string
	''' identical to its field name; a new field needs a matching line here, or its accessors will
	''' hit a null wrapper.
	''' </summary>
	Protected Overrides Sub InitializeProperties()
		MyBase.InitializeProperties()

		m_PresentValue = New GenericBacnetProperty(Of Object)(Me, "m_PresentValue")
		m_Description = New GenericBacnetProperty(Of String)(Me, "m_Description")
		m_EffectivePeriod = New GenericBacnetProperty(Of DateRange)(Me, "m_EffectivePeriod")
		m_WeeklySchedule = New GenericBacnetProperty(Of WeekSchedule)(Me, "m_WeeklySchedule")
		m_ScheduleDefault = New GenericBacnetProperty(Of Object)(Me, "m_ScheduleDefault")
		m_ExceptionSchedule = New GenericBacnetProperty(Of ExceptionSchedule)(Me, "m_ExceptionSchedule")
		m_ListOfObjectPropertyReferences = New GenericBacnetProperty(Of ObjectPropertyCollection(Of DeviceObjectPropertyReference))(Me, "m_ListOfObjectPropertyReferences")
		m_PriorityForWriting = New GenericBacnetProperty(Of UInt32)(Me, "m_PriorityForWriting")
		m_StatusFlags = New GenericBacnetProperty(Of BitString(Of StatusFlags))(Me, "m_StatusFlags")
		m_Reliability = New GenericBacnetProperty(Of Reliability)(Me, "m_Reliability")
		m_OutOfService = New GenericBacnetProperty(Of Boolean)(Me, "m_OutOfService")
		m_ProfileName = New GenericBacnetProperty(Of String)(Me, "m_ProfileName")
		m_NextState = New GenericBacnetProperty(Of Object)(Me, "m_NextState")
		m_TimeToNextState = New GenericBacnetProperty(Of UInt32)(Me, "m_TimeToNextState")
	End Sub

	''' <summary>
	''' Returns AsnPrimitiveType.Null when none of the three sources yields a type. For example,
	''' with ScheduleDefault Nothing, WeeklySchedule Nothing and ExceptionSchedule set, the result
	''' is whatever ExceptionSchedule.GetTimeValueType returns.
	''' </summary>
	Public Function GetScheduleType() As AsnPrimitiveType
		'Try to find the schedule type from the value of the SCHEDULE_DEFAULT property
		If ScheduleDefault IsNot Nothing Then
			' A non-null default decides the answer by itself; the weekly and exception schedules
			' are not consulted even if their values differ in type.
			Return AsnUtils.GetValueAsnPrimitiveType(ScheduleDefault)
		Else
			' A missing weekly schedule is treated the same as one reporting Null, so that both
			' cases fall through to the exception schedule check below.
			Dim result As AsnPrimitiveType = If(WeeklySchedule IsNot Nothing, WeeklySchedule.GetTimeValueType(), AsnPrimitiveType.Null)

			' The fallback runs only while the result is still Null, so a type found in the weekly
			' schedule always takes precedence over the exception schedule.
			If result = AsnPrimitiveType.Null AndAlso ExceptionSchedule IsNot Nothing Then
				result = ExceptionSchedule.GetTimeValueType()
			End If

			Return result
		End If
	End Function
End Class
