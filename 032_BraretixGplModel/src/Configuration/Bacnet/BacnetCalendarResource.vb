' Defines four serializable BACnet resources: a calendar, a schedule, a VAV differential pressure
' analog input and a VAV damper actuator. The calendar and schedule each keep their configuration
' as XML text. When they are validated or written to the controller, a platform service turns that
' XML into a byte property. That byte property is sized from the device memory map entry minus the
' name and type fields. The schedule also rebuilds its display format whenever its XML changes.
' The pressure input keeps its COV increment units in step with its chosen unit, and the actuator
' builds position and command sub-resources on demand and refreshes them when their parameter
' properties change.
#Region " Imports "

Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Gpl.Model.Platforms.Bacnet
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.Bacnet
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Serialization
Imports Braretix.Shared.Serialization.Xml
Imports Braretix.Network.Data.Bacnet
Imports System.IO

#End Region

Namespace Configuration.Bacnet

    ''' <summary>
    ''' A resource representing a Bacnet Calendar object.
    ''' </summary>
    <Serializable(), _
    System.ComponentModel.Description("Calendar"), _
    IncludeInStatistics(True), _
    DefaultResourceMode(ResourceMode.InactiveAllowed Or ResourceMode.MultipleIndexes Or ResourceMode.MultipleResources Or ResourceMode.SharingAllowed Or ResourceMode.Dynamic), _
    ResourceConfigurationInfo("Calendar"), _
    ResourceBlockInfo(GetType(BacnetCalendar))> _
    Public Class BacnetCalendarResource
        Inherits BacnetObjectResource
        Implements ICalendarResource

#Region " Properties "

        ''' <summary>
        ''' Marked NonSerialized and not written by the custom serialization, so an instance rebuilt
        ''' through the deserialization constructor starts with False until a caller sets it again.
        ''' </summary>
        <NonSerialized()>
        Private m_IsTemporary As Boolean

        ''' <summary>
        ''' Selects what GetObjectType reports: True gives Hidden and False gives Binary; the
        ''' ObjectType value actually streamed is chosen separately in WriteDataPropertyToStream.
        ''' </summary>
        Public Property IsTemporary As Boolean
            Get
                Return m_IsTemporary
            End Get
            Set(value As Boolean)
                m_IsTemporary = value
            End Set
        End Property

        ''' <summary>
        ''' Each typed getter casts the entry stored under a fixed key in Properties, so the key
        ''' strings must match those used in InitializeProperties exactly, and the cast must match
        ''' the type added there.
        ''' </summary>
        Public Overrides ReadOnly Property ObjectName As StringProperty
            Get
                Return DirectCast(Me.Properties("ObjectName"), StringProperty)
            End Get
        End Property

        Public Overrides ReadOnly Property ObjectType As ScalarProperty
            Get
                Return DirectCast(Me.Properties("ObjectType"), ScalarProperty)
            End Get
        End Property

        ''' <summary>
        ''' Backed by the "CalendarConfiguration" entry; its bytes are derived from XmlConfiguration
        ''' and are never persisted themselves, because CanBeSerialized is turned off in
        ''' InitializeProperties.
        ''' </summary>
        Public ReadOnly Property BinaryConfiguration() As BinaryProperty Implements ICalendarResource.BinaryConfiguration
            Get
                Return DirectCast(Me.Properties("CalendarConfiguration"), BinaryProperty)
            End Get
        End Property

        Public Overrides ReadOnly Property Visible As BooleanProperty
            Get
                Return DirectCast(Me.Properties("Visible"), BooleanProperty)
            End Get
        End Property

        ''' <summary>
        ''' Holds the calendar definition as XML text; it is excluded from the controller binary
        ''' stream and saved to a separate file by SerializeProperty.
        ''' </summary>
        Public ReadOnly Property XmlConfiguration() As StringProperty Implements ICalendarResource.XmlConfiguration
            Get
                Return DirectCast(Me.Properties("XmlConfiguration"), StringProperty)
            End Get
        End Property

#End Region

#Region " Constructors "

        ''' <summary>
        ''' The index is zero-based; the object name, the BACnet instance number and the XML file
        ''' name all use Index + 1.
        ''' </summary>
        Public Sub New(ByVal index As Integer)
            MyBase.New(index)
        End Sub

        ''' <summary>
        ''' Deserialization constructor; the base class restores the stored property values from the
        ''' serialization info.
        ''' </summary>
        Protected Sub New(ByVal info As Runtime.Serialization.SerializationInfo, ByVal context As Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region " Methods "

        ''' <summary>
        ''' Initializes the properties array in the object.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            ' Creates the five properties under the keys the typed getters look up; ObjectName is
            ' limited to 32 characters.
            MyBase.Properties.Add(New BinaryProperty(Me, "CalendarConfiguration"))
            MyBase.Properties.Add(New StringProperty(Me, "ObjectName", 32))
            MyBase.Properties.Add(New ScalarProperty(Me, "ObjectType", ScalarPropertyType.UnsignedInteger8Bits))
            MyBase.Properties.Add(New BooleanProperty(Me, "Visible"))
            MyBase.Properties.Add(New StringProperty(Me, "XmlConfiguration"))

            ' ObjectType starts at 0 but is overwritten during each write. The default name is the
            ' type's display name followed by Index + 1; for example, index 2 gives the display
            ' name followed by 3.
            Me.ObjectType.Value = 0
            'Note that the numbering is the same for schedules and calendars.
            Me.ObjectName.Value = String.Format("{0} {1}", ResourceManager.GetResourceDisplayName(Me.GetType), Index + 1)

            ' Visible and the XML text exist only on the project side and are kept out of the
            ' controller stream, while the derived bytes are kept out of serialization because
            ' TransformCalendarXmlToBinary rebuilds them from the XML.
            Me.Visible.IncludeInBinaryStream = False
            Me.Visible.Value = False
            Me.XmlConfiguration.IncludeInBinaryStream = False
            Me.BinaryConfiguration.CanBeSerialized = False

            ' Called after all defaults are assigned so they are saved together as the starting
            ' state.
            Me.Save()
        End Sub

        ''' <summary>
        ''' The XML is not stored inline. It is wrapped in an OuterableObject under the relative
        ''' path Config\Bacnet\Schedules\Calendar{Index + 1}.xml, so index 0 maps to Calendar1.xml.
        ''' Calendars use the same folder as schedules but a different file prefix, so the two do
        ''' not collide. All other properties use the base serialization.
        ''' </summary>
        Protected Overrides Sub SerializeProperty(prop As [Shared].Properties.ObjectProperty, info As Runtime.Serialization.SerializationInfo)
            If (prop Is Me.XmlConfiguration) Then
                info.AddValue(Me.XmlConfiguration.Name, New OuterableObject(String.Format("Config\Bacnet\Schedules\Calendar{0}.xml", Me.Index + 1), Me.XmlConfiguration.GetSerializedValue(String.Empty)))
            Else
                MyBase.SerializeProperty(prop, info)
            End If
        End Sub

        ''' <summary>
        ''' Runs the base setup first, then reads the device template's memory map to size the
        ''' configuration bytes.
        ''' </summary>
        Protected Overrides Sub InternalSetupResource()
            MyBase.InternalSetupResource()

            ' Assumes DevicePlatform is a BacnetPlatform whose template has a MemoryMapComponent;
            ' otherwise the cast fails or the lookup returns Nothing, and the next line throws.
            Dim mapComponent = CType(CType(MyBase.DevicePlatform, BacnetPlatform).DeviceTemplate.GetComponent(GetType(MemoryMapComponent)), MemoryMapComponent)

            ' The calendar element's bytes are shared with the name and type fields, so only the
            ' remainder is left for the configuration. For example, with an element length of 100
            ' and name plus type taking 33 bytes, the configuration gets 67 bytes.
            Dim len = mapComponent.GetEntry("Calendar").ElementLength - (Me.ObjectName.BinarySize + Me.ObjectType.BinarySize)

            Me.BinaryConfiguration.NumberOfBytes = len
        End Sub

        ''' <summary>
        ''' Adjusts some properties just before the base class writes them. ObjectType becomes
        ''' Analog when XML is present and Hidden when it is empty. The configuration bytes are
        ''' regenerated from the current XML so the stream never carries stale data. This method
        ''' does not consult GetObjectType.
        ''' </summary>
        Protected Overrides Sub WriteDataPropertyToStream(stream As MemoryStream, prop As ResourceProperty)
            If (prop Is Me.ObjectType) Then
                If Not String.IsNullOrEmpty(Me.XmlConfiguration.Value) Then
                    'To be an Analog Value with Supervised Write at runtime.
                    prop.Value = BacnetObjectType.Analog
                Else
                    'We put it as hidden.
                    prop.Value = BacnetObjectType.Hidden
                End If
            ElseIf (prop Is Me.BinaryConfiguration) Then
                ' Throws InvalidConfigurationException if the XML cannot be transformed, which
                ' stops the write before the base writes the property.
                Me.TransformCalendarXmlToBinary()
            End If

            ' Every property, including the two adjusted above, is finally written by the base
            ' implementation.
            MyBase.WriteDataPropertyToStream(stream, prop)
        End Sub

        ''' <summary>
        ''' IsTemporary alone decides the result here, independently of the value streamed for
        ''' ObjectType.
        ''' </summary>
        Public Overrides Function GetObjectType() As BacnetObjectType
            If Me.IsTemporary Then
                Return BacnetObjectType.Hidden
            Else
                Return BacnetObjectType.Binary
            End If
        End Function

        ''' <summary>
        ''' The instance number is Index + 1, so index 0 is exposed as Calendar instance 1.
        ''' </summary>
        Public Overrides Function GetObjectIdentifier() As Network.Data.Bacnet.ObjectIdentifier
            Return New ObjectIdentifier(Network.Data.Bacnet.ObjectType.Calendar, Me.Index + 1)
        End Function

        ''' <summary>
        ''' Calendars have no priority table.
        ''' </summary>
        Public Overrides Function HasPriorityTable() As Boolean
            Return False
        End Function

#Region " " 'Calendar specific

        ''' <summary>
        ''' Does nothing when there is no platform, no ICalendarTransformService, or empty XML; in
        ''' those cases BinaryConfiguration keeps whatever value it had before.
        ''' </summary>
        Private Sub TransformCalendarXmlToBinary()
            'Transform the test xml into a binary array
            Dim provider = If(Me.DevicePlatform Is Nothing, Nothing, Me.DevicePlatform.GetService(Of ICalendarTransformService)())
            If provider IsNot Nothing Then
                'Transform the xml into a byte array.
                If Not String.IsNullOrEmpty(Me.XmlConfiguration.Value) Then
                    ' Any failure in the service is rethrown as InvalidConfigurationException
                    ' naming calendar Index + 1, with the original exception kept as the inner
                    ' exception.
                    Try
                        ' The service returns the byte array that is stored directly as the
                        ' property value.
                        Me.BinaryConfiguration.Value = provider.TransformCalendarXmlToBinary(Me.XmlConfiguration.Value)
                    Catch ex As System.Exception
                        Throw New InvalidConfigurationException(String.Format("There are some errors in the configuration of the calendar {0} that " & _
                            "prevent sending it to the controller.", Me.Index + 1), ex)
                    End Try
                End If
            End If
        End Sub

        ''' <summary>
        ''' When setting the config file, the properties are set to the cache
        ''' and we have to update other properties based on these values.
        ''' </summary>
        Public Overrides Sub ValidateConfiguration(platform As Platforms.Platform)
            ' The base validation runs first; converting afterwards makes XML errors surface at
            ' validation time rather than only when writing to the controller.
            MyBase.ValidateConfiguration(platform)

            Me.TransformCalendarXmlToBinary()
        End Sub

#End Region

#End Region

#Region " ICalendarResource Members "

        ''' <summary>
        ''' Copies only the XML text and saves that property; the binary form is not rebuilt here
        ''' but on the next validation or write.
        ''' </summary>
        Private Sub ConfigureFromCalendarInfo(calendarInfo As ScheduleFileInfo) Implements ICalendarResource.ConfigureFromCalendarInfo
            Me.XmlConfiguration.Value = calendarInfo.XmlConfiguration
            Me.XmlConfiguration.Save()
        End Sub

#End Region

    End Class

#Region " Schedules "

    ''' <summary>
    ''' A resource representing a Bacnet Schedule object.
    ''' </summary>
    <Serializable(), _
    System.ComponentModel.Description("Schedule"), _
    IncludeInStatistics(True), _
    DefaultResourceMode(ResourceMode.InactiveAllowed Or ResourceMode.MultipleIndexes Or ResourceMode.MultipleResources Or ResourceMode.SharingAllowed Or ResourceMode.Dynamic), _
    ResourceConfigurationInfo("Schedule"), _
    ResourceBlockInfo(GetType(BacnetSchedule))> _
    Public Class BacnetScheduleResource
        Inherits BacnetObjectResource
        Implements IScheduleResource


#Region " Properties "

        ''' <summary>
        ''' Schedule getters mirror the calendar ones; the only difference is the byte property key,
        ''' "ScheduleConfiguration".
        ''' </summary>
        Public Overrides ReadOnly Property ObjectName As StringProperty
            Get
                Return DirectCast(Me.Properties("ObjectName"), StringProperty)
            End Get
        End Property

        Public Overrides ReadOnly Property ObjectType As ScalarProperty
            Get
                Return DirectCast(Me.Properties("ObjectType"), ScalarProperty)
            End Get
        End Property

        ''' <summary>
        ''' Bytes derived from XmlConfiguration by TransformScheduleXmlToBinary; excluded from
        ''' serialization in InitializeProperties.
        ''' </summary>
        Public ReadOnly Property BinaryConfiguration() As BinaryProperty Implements IScheduleResource.BinaryConfiguration
            Get
                Return DirectCast(Me.Properties("ScheduleConfiguration"), BinaryProperty)
            End Get
        End Property

        Public Overrides ReadOnly Property Visible As BooleanProperty
            Get
                Return DirectCast(Me.Properties("Visible"), BooleanProperty)
            End Get
        End Property

        Public ReadOnly Property XmlConfiguration() As StringProperty Implements IScheduleResource.XmlConfiguration
            Get
                Return DirectCast(Me.Properties("XmlConfiguration"), StringProperty)
            End Get
        End Property

#End Region

#Region " Constructors "

        Public Sub New(ByVal index As Integer)
            MyBase.New(index)
        End Sub

        Protected Sub New(ByVal info As Runtime.Serialization.SerializationInfo, ByVal context As Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region " Methods "

        ''' <summary>
        ''' Initializes the properties array in the object.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            ' Same layout and defaults as the calendar, with the byte property stored under
            ' "ScheduleConfiguration".
            MyBase.Properties.Add(New BinaryProperty(Me, "ScheduleConfiguration"))
            MyBase.Properties.Add(New StringProperty(Me, "ObjectName", 32))
            MyBase.Properties.Add(New ScalarProperty(Me, "ObjectType", ScalarPropertyType.UnsignedInteger8Bits))
            MyBase.Properties.Add(New BooleanProperty(Me, "Visible"))
            MyBase.Properties.Add(New StringProperty(Me, "XmlConfiguration"))

            ' ObjectType starts at 0 and is replaced by GetObjectType during each write; the
            ' default name follows the same display name plus Index + 1 rule as calendars.
            Me.ObjectType.Value = 0
            'Note that the numbering is the same for schedules and calendars.
            Me.ObjectName.Value = String.Format("{0} {1}", ResourceManager.GetResourceDisplayName(Me.GetType), Index + 1)

            ' Visible and the XML stay out of the controller stream, and the regenerated bytes
            ' stay out of serialization.
            Me.Visible.IncludeInBinaryStream = False
            Me.Visible.Value = False
            Me.XmlConfiguration.IncludeInBinaryStream = False
            Me.BinaryConfiguration.CanBeSerialized = False

            Me.Save()
        End Sub

        Protected Overrides Sub SerializeProperty(prop As [Shared].Properties.ObjectProperty, info As Runtime.Serialization.SerializationInfo)
            If (prop Is Me.XmlConfiguration) Then
                ' The XML goes to Config\Bacnet\Schedules\Schedule{Index + 1}.xml, for example
                ' Schedule1.xml for index 0, alongside the calendar files.
                info.AddValue(Me.XmlConfiguration.Name, New OuterableObject(String.Format("Config\Bacnet\Schedules\Schedule{0}.xml", Me.Index + 1), Me.XmlConfiguration.GetSerializedValue(String.Empty)))
            Else
                MyBase.SerializeProperty(prop, info)
            End If
        End Sub

        Protected Overrides Sub InternalSetupResource()
            MyBase.InternalSetupResource()

            ' Requires a BacnetPlatform whose device template has a MemoryMapComponent, the same
            ' as the calendar.
            Dim mapComponent = CType(CType(MyBase.DevicePlatform, BacnetPlatform).DeviceTemplate.GetComponent(GetType(MemoryMapComponent)), MemoryMapComponent)

            ' The "Schedule" memory-map element holds name, type and configuration, so the
            ' configuration gets the element length minus the name and type sizes.
            Dim len = mapComponent.GetEntry("Schedule").ElementLength - (Me.ObjectName.BinarySize + Me.ObjectType.BinarySize)

            Me.BinaryConfiguration.NumberOfBytes = len
        End Sub

        ''' <summary>
        ''' Whenever a property named like XmlConfiguration changes, LoadFormat recomputes
        ''' ResourceFormat from the new XML. An error in that XML therefore throws out of the change
        ''' notification.
        ''' </summary>
        Protected Overrides Sub OnPropertyChanged(e As PropertyChangedEventArgs)
            MyBase.OnPropertyChanged(e)

            If e.PropertyName.Equals(Me.XmlConfiguration.Name) Then
                Me.LoadFormat()
            End If
        End Sub

        ''' <summary>
        ''' Unlike the calendar, ObjectType is always streamed as Analog through GetObjectType, even
        ''' when the XML is empty.
        ''' </summary>
        Protected Overrides Sub WriteDataPropertyToStream(stream As MemoryStream, prop As ResourceProperty)
            If (prop Is Me.ObjectType) Then
                'To be an Analog Value supervised Write at runtime.
                prop.Value = Me.GetObjectType()
            ElseIf (prop Is Me.BinaryConfiguration) Then
                ' Regenerates the bytes from the current XML just before they are written;
                ' failures abort the write with InvalidConfigurationException.
                Me.TransformScheduleXmlToBinary()
            End If

            MyBase.WriteDataPropertyToStream(stream, prop)
        End Sub

        Public Overrides Function GetObjectType() As BacnetObjectType
            Return BacnetObjectType.Analog
        End Function

        Public Overrides Function GetObjectIdentifier() As Network.Data.Bacnet.ObjectIdentifier
            ' The instance number is Index + 1 with the Schedule object type, so schedule and
            ' calendar instances are numbered independently.
            Return New ObjectIdentifier(Network.Data.Bacnet.ObjectType.Schedule, Me.Index + 1)
        End Function

        Public Overrides Function HasPriorityTable() As Boolean
            Return False
        End Function

#Region " " 'Schedule specific

        ''' <summary>
        ''' Transform the test XML into a binary array inintialized into the binary property of the resource.
        ''' </summary>
        Private Sub TransformScheduleXmlToBinary()
            'Transform the test xml into a binary array
            Dim provider = If(Me.DevicePlatform Is Nothing, Nothing, Me.DevicePlatform.GetService(Of IScheduleTransformService)())
            ' Skips the conversion without error when there is no platform, no
            ' IScheduleTransformService, or empty XML, leaving the previous bytes in place.
            If provider IsNot Nothing Then
                'Transform the xml into a byte array.
                If Not String.IsNullOrEmpty(Me.XmlConfiguration.Value) Then
                    Try
                        ' Exceptions from the service are wrapped with the schedule number Index +
                        ' 1 and kept as the inner exception.
                        Me.BinaryConfiguration.Value = provider.TransformScheduleXmlToBinary(Me.XmlConfiguration.Value)
                    Catch ex As System.Exception
                        Throw New InvalidConfigurationException(String.Format("There are some errors in the configuration of the schedule {0} that " & _
                            "prevent sending it to the controller.", Me.Index + 1), ex)
                    End Try
                End If
            End If
        End Sub

        ''' <summary>
        ''' When setting the config file, the properties are set to the cache
        ''' and we have to update other properties based on these values.
        ''' </summary>
        Public Overrides Sub ValidateConfiguration(platform As Platforms.Platform)
            ' The XML conversion runs after the base validation so that XML errors are reported
            ' during validation.
            MyBase.ValidateConfiguration(platform)

            Me.TransformScheduleXmlToBinary()
        End Sub

        ''' <summary>
        ''' Load the actual shapes format based on the xml format.
        ''' </summary>
        Private Sub LoadFormat()
            ' Asks the same transform service for a format built from the XML and the owning
            ' project. No service, no platform or empty XML leaves ResourceFormat unchanged. A
            ' failure is reported as a format import error for schedule Index + 1.
            Dim provider As IScheduleTransformService = If(Me.DevicePlatform Is Nothing, Nothing, Me.DevicePlatform.GetService(Of IScheduleTransformService)())
            If provider IsNot Nothing Then
                If Not String.IsNullOrEmpty(Me.XmlConfiguration.Value) Then
                    Try
                        Me.ResourceFormat = provider.GetFormat(Me.XmlConfiguration.Value, Me.Project)
                    Catch ex As System.Exception
                        Throw New InvalidConfigurationException(String.Format("There are some errors in the configuration of the schedule {0} that " & _
                            "prevent importing its format.", Me.Index + 1), ex)
                    End Try
                End If
            End If
        End Sub

#End Region

#End Region

#Region " IScheduleResource Members "

        ''' <summary>
        ''' Stores and saves only the XML text; the binary form is produced later by validation or a
        ''' write.
        ''' </summary>
        Private Sub ConfigureFromScheduleInfo(scheduleInfo As ScheduleFileInfo) Implements IScheduleResource.ConfigureFromScheduleInfo
            Me.XmlConfiguration.Value = scheduleInfo.XmlConfiguration
            Me.XmlConfiguration.Save()
        End Sub
#End Region

    End Class

#End Region

#Region " VAV Diff Pressure Analog Input "

    ''' <summary>
    ''' A single, fixed BACnet Analog Input at instance 5. Its COV increment units follow the chosen
    ''' ObjectUnit, and the default unit follows the project's measurement system.
    ''' </summary>
    <Serializable()> _
    <System.ComponentModel.Description("VAV Differential Pressure")> _
    <DefaultResourceMode(ResourceMode.SingleIndex Or ResourceMode.SingleResource Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed)> _
    <ResourceConfigurationInfo("VavDiffPressure")> _
    Public Class BacnetVavDiffPressureResource
        Inherits BacnetObjectResource

#Region " Properties "

        ''' <summary>
        ''' Fixed instance number used by GetObjectIdentifier, whatever the resource index.
        ''' </summary>
        Public Const DiffPressureObjectInstance As Integer = 5

        Public Overrides ReadOnly Property ObjectName As StringProperty
            Get
                Return DirectCast(Me.Properties("ObjectName"), StringProperty)
            End Get
        End Property

        ''' <summary>
        ''' Stores an EngineeringUnits value in 8 bits; it drives both ResourceFormat in
        ''' InternalSave and the COV increment units in UpdateCovIncrementUnit.
        ''' </summary>
        Public ReadOnly Property ObjectUnit() As ScalarProperty
            Get
                Return DirectCast(Me.Properties("ObjectUnit"), ScalarProperty)
            End Get
        End Property

        ''' <summary>
        ''' COV timing values are 16-bit counts in seconds; their units are frozen in
        ''' InitializeProperties.
        ''' </summary>
        Public ReadOnly Property CovPeriod As Configuration.Common.ScalarWithUnitsProperty
            Get
                Return DirectCast(Me.Properties("CovPeriod"), Common.ScalarWithUnitsProperty)
            End Get
        End Property

        Public ReadOnly Property CovMinSendTime As Configuration.Common.ScalarWithUnitsProperty
            Get
                Return DirectCast(Me.Properties("CovMinSendTime"), Common.ScalarWithUnitsProperty)
            End Get
        End Property

        ''' <summary>
        ''' A 32-bit real whose base units are replaced each time ObjectUnit changes.
        ''' </summary>
        Public ReadOnly Property CovIncrement As Configuration.Common.ScalarWithUnitsProperty
            Get
                Return DirectCast(Me.Properties("CovIncrement"), Common.ScalarWithUnitsProperty)
            End Get
        End Property

        Public Overrides ReadOnly Property ObjectType() As ScalarProperty
            Get
                Return DirectCast(Me.Properties("ObjectType"), ScalarProperty)
            End Get
        End Property

        Public Overrides ReadOnly Property Visible As BooleanProperty
            Get
                Return DirectCast(Me.Properties("Visible"), BooleanProperty)
            End Get
        End Property

#End Region

#Region " Constructor "

        Public Sub New(index As Integer)
            MyBase.New(index)
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region " Methods "

        ''' <summary>
        ''' Sets the defaults: name "DifferentialPressure", no units, visible but not streamed, COV
        ''' minimum send time 5 s, COV period 600 s, increment 1. ObjectUnit is only moved to a
        ''' pressure unit later, in InternalSetupResource, for new resources.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            MyBase.Properties.Add(New StringProperty(Me, "ObjectName", 32))
            MyBase.Properties.Add(New ScalarProperty(Me, "ObjectUnit", ScalarPropertyType.UnsignedInteger8Bits))
            MyBase.Properties.Add(New Configuration.Common.ScalarWithUnitsProperty(Me, "CovPeriod", ScalarPropertyType.UnsignedInteger16Bits, Network.Data.Units.UnitsManager.GetUnit(Network.Data.Units.EngineeringUnits.Second)))
            MyBase.Properties.Add(New Configuration.Common.ScalarWithUnitsProperty(Me, "CovMinSendTime", ScalarPropertyType.UnsignedInteger16Bits, Network.Data.Units.UnitsManager.GetUnit(Network.Data.Units.EngineeringUnits.Second)))
            MyBase.Properties.Add(New Configuration.Common.ScalarWithUnitsProperty(Me, "CovIncrement", ScalarPropertyType.Real32Bits))
            MyBase.Properties.Add(New ScalarProperty(Me, "ObjectType", ScalarPropertyType.UnsignedInteger8Bits))
            MyBase.Properties.Add(New BooleanProperty(Me, "Visible"))

            Me.ObjectType.Value = 0
            Me.ObjectName.Value = "DifferentialPressure"
            Me.ObjectUnit.Value = Network.Data.Units.EngineeringUnits.NoUnits
            Me.Visible.IncludeInBinaryStream = False
            Me.Visible.Value = True
            Me.CovMinSendTime.Value = 5
            Me.CovPeriod.Value = 600
            Me.CovIncrement.Value = 1
            ' Freezing keeps all three COV properties in their assigned units; the increment's
            ' base units are still changed programmatically in UpdateCovIncrementUnit.
            Me.CovIncrement.FreezeUnits = True
            Me.CovPeriod.FreezeUnits = True
            Me.CovMinSendTime.FreezeUnits = True

            Me.Save()
        End Sub

        ''' <summary>
        ''' Reported as an analog object.
        ''' </summary>
        Public Overrides Function GetObjectType() As BacnetObjectType
            Return BacnetObjectType.Analog
        End Function

        Public Overrides Function GetObjectIdentifier() As Network.Data.Bacnet.ObjectIdentifier
            ' Always Analog Input instance 5, so only one such object can exist per device, which
            ' matches the single-index, single-resource mode.
            Return New ObjectIdentifier(Network.Data.Bacnet.ObjectType.AnalogInput, DiffPressureObjectInstance)
        End Function

        ''' <summary>
        ''' After the base save, the display format follows ObjectUnit: an engineering-units format
        ''' for a real unit, or Nothing for NoUnits.
        ''' </summary>
        Protected Overrides Sub InternalSave()
            MyBase.InternalSave()

            If Me.ObjectUnit.Value <> Network.Data.Units.EngineeringUnits.NoUnits Then
                Me.ResourceFormat = New EngineeringUnitsFormat(Network.Data.Units.UnitsManager.GetUnit(ObjectUnit.Value))
            Else
                Me.ResourceFormat = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Applies only to newly created resources. The increment is set to 1 with pascal as its
        ''' base units. ObjectUnit becomes pascal for metric projects and inches of water otherwise.
        ''' Resources loaded from storage keep their saved values.
        ''' </summary>
        Protected Overrides Sub InternalSetupResource()
            If MyBase.IsNew Then
                Me.CovIncrement.FastSetValue(1)
                Me.CovIncrement.SetBaseUnits(Network.Data.Units.UnitsManager.GetUnit(Network.Data.Units.EngineeringUnits.PascalUnit))
                Me.CovIncrement.Save()

                If Me.Project.MeasurementSystem = Network.Data.MeasurementSystem.Metric Then
                    Me.ObjectUnit.Value = Network.Data.Units.EngineeringUnits.PascalUnit
                Else
                    Me.ObjectUnit.Value = Network.Data.Units.EngineeringUnits.InchesOfWater
                End If
                Me.ObjectUnit.Save()
            End If
        End Sub

        ''' <summary>
        ''' Any change to ObjectUnit re-aligns the COV increment units so the increment stays
        ''' expressed in the same unit as the value.
        ''' </summary>
        Protected Overrides Sub OnResourcePropertyChanged(e As ResourcePropertyChangedEventArgs)
            MyBase.OnResourcePropertyChanged(e)

            If e.Property Is Me.ObjectUnit Then
                UpdateCovIncrementUnit()
            End If
        End Sub

        ''' <summary>
        ''' Reapplies the unit alignment after loading so the increment units match the restored
        ''' ObjectUnit.
        ''' </summary>
        Protected Overrides Sub OnAfterDeserialization(info As SerializationInfo)
            MyBase.OnAfterDeserialization(info)

            UpdateCovIncrementUnit()
        End Sub

        ''' <summary>
        ''' With NoUnits, the increment's base units are cleared. Otherwise the current value is
        ''' converted only when the old and new units share a group name but differ in id. For
        ''' example, 1 Pa becomes about 0.004 inH2O when switching to inches of water. Across groups
        ''' the number is kept and only the units change. A change notification is raised in every
        ''' case.
        ''' </summary>
        Private Sub UpdateCovIncrementUnit()
            If Me.ObjectUnit.Value = Network.Data.Units.EngineeringUnits.NoUnits Then
                Me.CovIncrement.SetBaseUnits(Nothing)
            Else
                Dim unit = Network.Data.Units.UnitsManager.GetUnit(Me.ObjectUnit.Value)
                ' The group comparison ignores case; if the increment has no units yet, no
                ' conversion is done.
                If Me.CovIncrement.Units IsNot Nothing AndAlso unit.Group.Name.Equals(Me.CovIncrement.Units.Group.Name, StringComparison.InvariantCultureIgnoreCase) AndAlso unit.Id <> Me.CovIncrement.Units.Id Then
                    Me.CovIncrement.FastSetValue(Me.CovIncrement.Units.ConvertValue(Me.CovIncrement.Value, unit))
                End If

                Me.CovIncrement.SetBaseUnits(unit)
                Me.CovIncrement.Save()
            End If
            ' Raised even when nothing changed so that bound views refresh the increment and its
            ' units.
            Me.CovIncrement.NotifyValueChanged(Me.CovIncrement, Nothing)
        End Sub

        ''' <summary>
        ''' Acts only when the increment is currently in the "Pressure" unit group. The new unit is
        ''' chosen from the project's measurement system: pascal for metric, inches of water
        ''' otherwise.
        ''' </summary>
        Public Overrides Sub ChangeMeasurementSystem(newSystem As Network.Data.MeasurementSystem)
            MyBase.ChangeMeasurementSystem(newSystem)

            'When the user changes the measurement system, update the CovIncrement unit and the default display unit.
            'Other units are not exposed to the user so it is not necessary to convert everything.
            If (Me.CovIncrement.Units IsNot Nothing) AndAlso (Me.CovIncrement.Units.Group.Name = "Pressure") Then
                If Me.Project.MeasurementSystem = Network.Data.MeasurementSystem.Metric Then
                    Me.ObjectUnit.Value = Network.Data.Units.EngineeringUnits.PascalUnit
                Else
                    Me.ObjectUnit.Value = Network.Data.Units.EngineeringUnits.InchesOfWater
                End If
                Me.ObjectUnit.Save()
            End If
        End Sub

#End Region

    End Class

#End Region

#Region " VAV Damper Actuator "

    ''' <summary>
    ''' The damper actuator, exposed as Analog Output instance 7 for the command and Analog Input
    ''' instance 6 for the position. Each half has a parameter property and a sub-resource for
    ''' display.
    ''' </summary>
    <Serializable()> _
    <System.ComponentModel.Description("Internal Actuator")> _
    <DefaultResourceMode(ResourceMode.SingleIndex Or ResourceMode.SingleResource Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed)> _
    <ResourceConfigurationInfo("VavActuator")> _
    Public Class BacnetVavActuatorResource
        Inherits BacnetObjectResource

#Region " Properties "

        ''' <summary>
        ''' Fixed instance numbers used by GetDamperCommandObjectIdentifier and
        ''' GetDamperPositionObjectIdentifier.
        ''' </summary>
        Public Const DamperCommandObjectInstance As Integer = 7
        Public Const DamperPositionObjectInstance As Integer = 6

        ''' <summary>
        ''' Marked NonSerialized, but GetObjectData and SetObjectData store and restore it
        ''' explicitly when it has been created.
        ''' </summary>
        <NonSerialized()>
        Private m_ActuatorPosition As BacnetVavActuatorPositionResource
        ''' <summary>
        ''' Created on first access with index 0 and this resource as owner, so a missing or
        ''' unrestored instance is always rebuilt here.
        ''' </summary>
        Public ReadOnly Property ActuatorPositionResource As BacnetVavActuatorPositionResource
            Get
                If Me.m_ActuatorPosition Is Nothing Then
                    Me.m_ActuatorPosition = New BacnetVavActuatorPositionResource(0, Me)
                End If
                Return Me.m_ActuatorPosition
            End Get
        End Property

        <NonSerialized()>
        Private m_ActuatorCommand As BacnetVavActuatorCommandResource
        ''' <summary>
        ''' Same lazy creation as the position sub-resource, for the command side.
        ''' </summary>
        Public ReadOnly Property ActuatorCommandResource As BacnetVavActuatorCommandResource
            Get
                If Me.m_ActuatorCommand Is Nothing Then
                    Me.m_ActuatorCommand = New BacnetVavActuatorCommandResource(0, Me)
                End If
                Return Me.m_ActuatorCommand
            End Get
        End Property

        ''' <summary>
        ''' Each parameter property carries its own name, type, visibility and unit for one of the
        ''' two BACnet objects.
        ''' </summary>
        Public ReadOnly Property ActuatorPosition() As BacnetObjectParametersProperty
            Get
                Return DirectCast(Me.Properties("ActuatorPosition"), BacnetObjectParametersProperty)
            End Get
        End Property

        Public ReadOnly Property ActuatorSetpoint() As BacnetObjectParametersProperty
            Get
                Return DirectCast(Me.Properties("ActuatorSetpoint"), BacnetObjectParametersProperty)
            End Get
        End Property

        ''' <summary>
        ''' A 32-bit real initialised to 50.
        ''' </summary>
        Public ReadOnly Property DefaultValue As ScalarProperty
            Get
                Return DirectCast(Me.Properties("DefaultValue"), ScalarProperty)
            End Get
        End Property

        ''' <summary>
        ''' Name, type and visibility delegate to the command parameters, so this resource is
        ''' identified by the damper command object.
        ''' </summary>
        Public Overrides ReadOnly Property ObjectName As StringProperty
            Get
                Return Me.ActuatorSetpoint.ObjectName
            End Get
        End Property

        Public Overrides ReadOnly Property ObjectType() As ScalarProperty
            Get
                Return Me.ActuatorSetpoint.ObjectType
            End Get
        End Property

        Public Overrides ReadOnly Property Visible() As BooleanProperty
            Get
                Return Me.ActuatorSetpoint.Visible
            End Get
        End Property

#End Region

#Region " Constructors "

        ''' <summary>
        ''' Automatic renaming is turned off in both constructors because the sub-resources carry
        ''' their own display names.
        ''' </summary>
        Public Sub New(ByVal index As Integer)
            MyBase.New(index)

            'These Bacnet objects have their sub resource set for display separatly
            Me.AutomaticRename = False
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)

            'These Bacnet objects have their sub resource set for display separatly
            Me.AutomaticRename = False
        End Sub

#End Region

#Region " Methods "

        ''' <summary>
        ''' Sets both objects visible, with type 0, percent units and the names "DamperPosition" and
        ''' "DamperCommand". Each property is saved separately instead of through a single Save on
        ''' the resource.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            MyBase.Properties.Add(New BacnetObjectParametersProperty(Me, "ActuatorPosition"))
            MyBase.Properties.Add(New BacnetObjectParametersProperty(Me, "ActuatorSetpoint"))
            MyBase.Properties.Add(New ScalarProperty(Me, "DefaultValue", ScalarPropertyType.Real32Bits))

            Me.ActuatorPosition.ObjectType.Value = 0
            Me.ActuatorSetpoint.ObjectType.Value = 0
            Me.ActuatorPosition.ObjectName.Value = "DamperPosition"
            Me.ActuatorSetpoint.ObjectName.Value = "DamperCommand"
            Me.ActuatorPosition.ObjectType.Value = 0
            Me.ActuatorPosition.Visible.Value = True
            Me.ActuatorSetpoint.ObjectType.Value = 0
            Me.ActuatorSetpoint.Visible.Value = True
            Me.ActuatorPosition.ObjectUnit.Value = Network.Data.Units.EngineeringUnits.Percent
            Me.ActuatorSetpoint.ObjectUnit.Value = Network.Data.Units.EngineeringUnits.Percent

            Me.DefaultValue.Value = 50

            Me.DefaultValue.Save()
            Me.ActuatorPosition.Save()
            Me.ActuatorSetpoint.Save()
        End Sub

        ''' <summary>
        ''' Ignored while deserializing. Otherwise a change to a parameter property refreshes only
        ''' its matching sub-resource, so their displayed properties follow the edit.
        ''' </summary>
        Protected Overrides Sub OnResourcePropertyChanged(e As ResourcePropertyChangedEventArgs)
            MyBase.OnResourcePropertyChanged(e)

            If Not Me.Deserializing Then
                If (Me.ActuatorPosition IsNot Nothing) AndAlso e.Property Is Me.ActuatorPosition Then
                    Me.ActuatorPositionResource.RefreshProperties()
                ElseIf (Me.ActuatorSetpoint IsNot Nothing) AndAlso e.Property Is Me.ActuatorSetpoint Then
                    Me.ActuatorCommandResource.RefreshProperties()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Replaces the base write entirely. Each property writes its own bytes in the
        ''' configuration endianness, with no per-property adjustment as in the schedule classes.
        ''' </summary>
        Protected Overrides Sub WriteDataPropertyToStream(stream As MemoryStream, prop As ResourceProperty)
            prop.WriteBinaryDataToStream(stream, Me.ConfigurationEndianness)
        End Sub

        Public Overrides Function GetObjectType() As BacnetObjectType
            Return BacnetObjectType.Analog
        End Function

        ''' <summary>
        ''' The resource's main identifier is the command object, Analog Output 7.
        ''' </summary>
        Public Overrides Function GetObjectIdentifier() As Network.Data.Bacnet.ObjectIdentifier
            Return GetDamperCommandObjectIdentifier()
        End Function

        Public Function GetDamperPositionObjectIdentifier() As Network.Data.Bacnet.ObjectIdentifier
            Return New ObjectIdentifier(Network.Data.Bacnet.ObjectType.AnalogInput, DamperPositionObjectInstance)
        End Function

        Public Function GetDamperCommandObjectIdentifier() As Network.Data.Bacnet.ObjectIdentifier
            Return New ObjectIdentifier(Network.Data.Bacnet.ObjectType.AnalogOutput, DamperCommandObjectInstance)
        End Function

        ''' <summary>
        ''' To prevent modifying Me.Modified when the autocalibration is done.
        ''' </summary>
        Protected Overrides Sub OnSuccessfulConfigurationWrite(platform As Platforms.Platform)
            'Nothing
        End Sub

        ''' <summary>
        ''' Empty overrides, so adding the first user or removing the last one triggers none of the
        ''' base behaviour.
        ''' </summary>
        Protected Overrides Sub OnFirstUserAdded(user As Configuration.ResourceUserInfo)
            'Nothing
        End Sub

        Protected Overrides Sub OnLastUserRemoved(user As Configuration.ResourceUserInfo)
            'Nothing
        End Sub

        ''' <summary>
        ''' Specified to not update the priority number display.
        ''' </summary>
        Public Overrides Function HasPriorityTable() As Boolean
            ' Returns True even though no table is kept here, which stops the priority number
            ' display from being updated.
            Return True
        End Function

        ''' <summary>
        ''' Sub-resources are written only if they were created, so their keys can be missing from
        ''' stored data.
        ''' </summary>
        Protected Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
            MyBase.GetObjectData(info, context)

            If Me.m_ActuatorPosition IsNot Nothing Then
                info.AddValue("m_ActuatorPosition", Me.m_ActuatorPosition)
            End If
            If Me.m_ActuatorCommand IsNot Nothing Then
                info.AddValue("m_ActuatorCommand", Me.m_ActuatorCommand)
            End If
        End Sub

        ''' <summary>
        ''' A missing key leaves the field for the lazy getters, which create a fresh sub-resource
        ''' on first access.
        ''' </summary>
        Protected Overrides Sub SetObjectData(info As SerializationInfo)
            MyBase.SetObjectData(info)

            SerializationTools.TryGetElementInSerializationInfo(info, "m_ActuatorPosition", Me.m_ActuatorPosition)
            SerializationTools.TryGetElementInSerializationInfo(info, "m_ActuatorCommand", Me.m_ActuatorCommand)
        End Sub

#End Region

    End Class

#End Region

End Namespace
