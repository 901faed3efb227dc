Imports System.ComponentModel
Imports Braretix.Network.Data
Imports Braretix.Shared
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Runtime
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Platforms.ShortStack
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Gpl.Model.Shapes.Blocks.ShortStack
Imports Braretix.Network.Data.Lon
Imports Braretix.Shared.Serialization
Imports Braretix.Shared.Serialization.Xml
Imports Braretix.Shared.Tools
Imports System.IO
Imports System.Runtime.Serialization

Namespace Configuration.ShortStack

  ''' <summary>
  ''' Represents the short stack calendar resource
  ''' </summary>
  <Serializable()> <Description("Calendar")> <IncludeInStatistics(True)> _
  <DefaultResourceMode(ResourceMode.MultipleResources Or ResourceMode.MultipleIndexes Or ResourceMode.SharingAllowed Or ResourceMode.Dynamic Or ResourceMode.InactiveAllowed)> _
  <ResourceConfigurationInfo("Calendar")> _
  <ResourceBlockInfo(GetType(ShortStackSchedule))> _
  Public Class ShortStackCalendarResource

    Inherits ShortStackObjectResource

    Implements INetworkVariableChangeableType
    Implements ICalendarResource

    ''' <summary>
    ''' Type and Format are not serialized as objects. GetObjectData stores only their names, and
    ''' SetObjectData rebuilds them on load.
    ''' </summary>
    <NonSerialized()> _
    Private m_Type As TypeFormatInfo
    <NonSerialized()> _
    Private m_Format As TypeFormatInfo

    ''' <summary>
    ''' Returns the binary configuration property.
    ''' </summary>
    Public ReadOnly Property BinaryConfiguration() As BinaryProperty Implements ICalendarResource.BinaryConfiguration
      Get
        Return CType(Properties("CalendarConfiguration"), BinaryProperty)
      End Get
    End Property ' BinaryConfiguration

    ''' <summary>
    ''' Returns the maximum send time property.
    ''' </summary>
    Public ReadOnly Property CovPeriod() As DrfConfigurationProperty
      Get
        Return CType(Properties("CovPeriod"), DrfConfigurationProperty)
      End Get
    End Property ' CovPeriod

    ''' <summary>
    ''' Returns the minimum send time property.
    ''' </summary>
    Public ReadOnly Property CovMinSendTime() As DrfConfigurationProperty
      Get
        Return CType(Properties("CovMinSendTime"), DrfConfigurationProperty)
      End Get
    End Property

    ''' <summary>
    ''' Returns the default output.
    ''' </summary>
    Public ReadOnly Property DefaultOutput() As DrfConfigurationProperty
      Get
        Return CType(Properties("DefaultOutput"), DrfConfigurationProperty)
      End Get
    End Property

    ''' <summary>
    ''' Returns the Lon Mark Object name used to represent this calendar in the user program.
    ''' </summary>
    Public ReadOnly Property LmoName() As String
      Get
        ' Index is zero-based, so index 0 gives "Calendar1". This name must match the LonMark
        ' object used in the bindings and in GetNetworkVariables.
        Return String.Format("Calendar{0}", Index + 1)
      End Get
    End Property ' LmoName

    ''' <summary>
    ''' Returns the network variable name associated to the calendar.
    ''' </summary>
    Public ReadOnly Property VariableName() As String
      Get
        ' Index 0 gives "Calendar_1", and the output variable becomes "nvoCalendar_1".
        Return String.Format("Calendar_{0}", Index + 1)
      End Get
    End Property

    ''' <summary>
    ''' Returns the name of the output variable.
    ''' </summary>
    Public ReadOnly Property OutputVariableName() As String
      Get
        Return "nvo" & VariableName
      End Get
    End Property ' OutputVariableName

#Region "ICalendarResource members"

    Public Overloads Property Type() As TypeFormatInfo Implements INetworkVariableChangeableType.Type
      Get
        Return m_Type
      End Get
      Set(ByVal value As TypeFormatInfo)
        ' Get rid of possible TypeIndex in the Type, which may be sent here by the UI dialogs
        value = value.Type
        ' The change event and the project-change notice fire only when the type actually differs.
        ' A clone is stored rather than the caller's instance.
        If (m_Type <> value) Then
          Dim e As New Braretix.Gpl.Model.PropertyChangedEventArgs(Me, "Type", m_Type, value)
          m_Type = value.Clone()
          OnPropertyChanged(e)

          Project.NotifyProjectChanged()
        End If

        ' This runs even when Type did not change. It keeps Format on the same type as Type,
        ' resetting it to Type when it is missing or belongs to another type.
        If Format Is Nothing OrElse m_Type <> Format.Type Then
          Format = m_Type.Clone()
        End If
      End Set
    End Property ' Type

    Public Overloads Property Format() As TypeFormatInfo Implements INetworkVariableChangeableType.Format
      Get
        Return m_Format
      End Get
      Set(ByVal value As TypeFormatInfo)
        ' There is no equality check, so every assignment raises a change event. DefaultOutput
        ' takes a clone, so the default value is encoded in the same format as the variable.
        Dim e As New Braretix.Gpl.Model.PropertyChangedEventArgs(Me, "Format", m_Format, value)
        m_Format = value
        DefaultOutput.Format = value.Clone()

        OnPropertyChanged(e)
      End Set
    End Property

    ''' <summary>
    ''' Returns the xml configuration property.
    ''' </summary>
    Public Overloads ReadOnly Property XmlConfiguration() As StringProperty Implements ICalendarResource.XmlConfiguration
      Get
        Return CType(Properties("XmlConfiguration"), StringProperty)
      End Get
    End Property ' XmlConfiguration

#End Region

    ''' <summary>
    ''' Creates a new instance of <see cref="ShortStackCalendarResource"/> class.
    ''' </summary>
    Public Sub New(ByVal index As Integer)
      MyBase.New(index)
    End Sub ' New

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      MyBase.New(info, context)
    End Sub

    Protected Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      MyBase.GetObjectData(info, context)

      info.AddValue("Type", m_Type.FullTypeName)
      info.AddValue("Format", m_Format.FullFormatName)
    End Sub

    Protected Overrides Sub SetObjectData(ByVal info As SerializationInfo)
      MyBase.SetObjectData(info)

      Dim fullTypeName As String = String.Empty

      ' When no Type was saved, the resource falls back to SNVT_tod_event.
      If SerializationTools.TryGetElementInSerializationInfo(info, "Type", fullTypeName) Then
        m_Type = New TypeFormatInfo(fullTypeName)
      Else
        ' reset value to default from when current scheduler was created
        m_Type = New TypeFormatInfo("SNVT_tod_event")
      End If

      Dim fullFormatName As String = String.Empty
      If SerializationTools.TryGetElementInSerializationInfo(info, "Format", fullFormatName) Then
        m_Format = New TypeFormatInfo(fullFormatName)
      End If

      ' When no Format was saved, Format falls back to a clone of Type, keeping the two
      ' consistent.
      If m_Format Is Nothing AndAlso m_Type IsNot Nothing Then
        m_Format = m_Type.Clone()
      End If
    End Sub

    Protected Overrides Sub InitializeProperties()
      Properties.Add(New BinaryProperty(Me, "CalendarConfiguration"))

      Properties.Add(New StringProperty(Me, "XmlConfiguration"))

      Properties.Add(New DrfConfigurationProperty(Me, "CovPeriod"))
      Properties.Add(New DrfConfigurationProperty(Me, "CovMinSendTime"))
      Properties.Add(New DrfConfigurationProperty(Me, "DefaultOutput"))

      ' The XML is the source of the schedule. It is kept out of the binary stream, and the binary
      ' is not serialized because WriteDataPropertyToStream regenerates it from the XML.
      XmlConfiguration.IncludeInBinaryStream = False
      BinaryConfiguration.CanBeSerialized = False

      If IsNew Then
        ' Both values are in seconds, so 600 gives a 10-minute maximum and 10 gives a 10-second
        ' minimum. They are applied and saved only for a new resource.
        CovPeriod.Value = 600 ' 10 minutes by default
        CovMinSendTime.Value = 10
        Save()
      End If
    End Sub ' InitializeProperties

    Protected Overrides Sub SerializeProperty(ByVal prop As ObjectProperty, ByVal info As SerializationInfo)
      If prop Is XmlConfiguration _
      Then
        ' The XML is stored under its own relative path. Index 0 gives
        ' Config\ShortStack\Schedules\Calendar1.xml.
        info.AddValue(XmlConfiguration.Name, New OuterableObject(String.Format("Config\ShortStack\Schedules\Calendar{0}.xml", Index + 1), XmlConfiguration.GetSerializedValue(String.Empty)))
      Else
        MyBase.SerializeProperty(prop, info)
      End If
    End Sub ' SerializeProperty

    Protected Overrides Sub InternalSetupResource()
      MyBase.InternalSetupResource()
      ' This covers a resource with no deserialized type. Both Type and Format start as
      ' SNVT_tod_event.
      If m_Type Is Nothing Then
        m_Type = New TypeFormatInfo("SNVT_tod_event")
        m_Format = New TypeFormatInfo("SNVT_tod_event")
      End If
      UpdateResourceDrivenUsers()

      ' The paths address the send-time and default-output settings of this calendar's output
      ' variable. For index 0:
      ' LonMarkObjects:ProgrammaticName="Calendar1"/NetworkVariables:ProgrammaticName=nvoCalendar_1/...
      ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(CovPeriod, String.Format("LonMarkObjects:ProgrammaticName=""{0}""/NetworkVariables:ProgrammaticName={1}/ConfigurationProperties:ProgrammaticName=SCPTmaxSendTime", LmoName, OutputVariableName)))
      ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(CovMinSendTime, String.Format("LonMarkObjects:ProgrammaticName=""{0}""/NetworkVariables:ProgrammaticName={1}/ConfigurationProperties:ProgrammaticName=SCPTminSendTime", LmoName, OutputVariableName)))
      ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(DefaultOutput, String.Format("LonMarkObjects:ProgrammaticName=""{0}""/NetworkVariables:ProgrammaticName={1}/ConfigurationProperties:ProgrammaticName=SCPTdefOutput", LmoName, OutputVariableName)))

      Dim service As ILonService = DevicePlatform.Device.GetService(Of ILonService)()

      ' The formats are resolved against the device's program ID, so a device service must be
      ' present.
      CovMinSendTime.Format = New TypeFormatInfo("SCPTminSendTime", service.ProgramId)
      CovPeriod.Format = New TypeFormatInfo("SCPTmaxSendTime", service.ProgramId)

      ' This relies on Format being set beforehand, either by deserialization or by the fallback
      ' above.
      DefaultOutput.Format = Format.Clone()

      ' The binary size comes from the "Calendar" entry of the device template's memory map. This
      ' requires a ShortStackPlatform whose template has a MemoryMapComponent.
      Dim size As Integer = CType(CType(DevicePlatform, ShortStackPlatform).DeviceTemplate.GetComponent(GetType(MemoryMapComponent)), MemoryMapComponent).GetEntry("Calendar").ElementLength
      BinaryConfiguration.NumberOfBytes = size
    End Sub ' InternalSetupResource

    Protected Overrides Sub WriteDataPropertyToStream(ByVal stream As IO.MemoryStream, ByVal prop As ResourceProperty)
      If (prop Is BinaryConfiguration) Then
        ' The binary is regenerated just before writing, so the controller receives the current
        ' XML schedule.
        TransformCalendarXmlToBinary()
      End If

      MyBase.WriteDataPropertyToStream(stream, prop)
    End Sub

    Protected Overrides Sub InternalConfigureDevice(ByVal platform As Platforms.Platform)
      Dim nvs As INetworkVariable() = GetNetworkVariables()
      ' The type is refreshed from the device first, so the comparison is not made against a stale
      ' cached type.
      nvs(0).RefreshType()

      If Type <> nvs(0).Type Then
        SetType()
      End If

      MyBase.InternalConfigureDevice(platform)
    End Sub

    Public Function GetNetworkVariables() As INetworkVariable() Implements INetworkVariableChangeableType.GetNetworkVariables
      Dim service As ILonService = DevicePlatform.Device.GetService(Of ILonService)()

      ' The single output variable is looked up by name under this calendar's LonMark object. The
      ' array always holds exactly one element.
      Dim nv As INetworkVariable = CType(CType(service.LonMarkObjects(LmoName), ILonObject).GetObjectFromQuery(("NetworkVariables:ProgrammaticName=" & OutputVariableName), False), INetworkVariable)

      Return New INetworkVariable() {nv}
    End Function

    Public Overridable Sub SetType() Implements INetworkVariableChangeableType.SetType
      ' Without a device there is nothing to change, and the call does nothing.
      If DevicePlatform Is Nothing OrElse DevicePlatform.Device Is Nothing Then

      Else
        Dim nvs As INetworkVariable() = GetNetworkVariables()
        Dim service As ILonService = DevicePlatform.Device.GetService(Of ILonService)()

        ' The type is changed only when virtual editing is supported or the device is offline with
        ' an image. A bound variable keeps its type. In every other case the call returns
        ' silently.
        If service.IsFeatureSupported(ServerFeature.NetworkVariableChangeTypeOffline) OrElse service.State = DeviceState.OfflineWithImage Then

          If Not nvs(0).IsBound Then
            nvs(0).ChangeType(Type, False)
            nvs(0).ChangeFormat(Format, True)

            UpdateResourceDrivenUsers()

            ' The change is pushed through an inactive NV definition resource at index 0,
            ' configured asynchronously.
            CType(ResourceManager.CreateInactiveResource(GetType(ShortStackNvDefinitionResource), 0), ShortStackNvDefinitionResource).ConfigureDeviceAsync(DevicePlatform) ' No need to observe and inquire about users
          End If
        End If
      End If
    End Sub

    Private Function GetIncludedTypes() As System.Collections.Generic.List(Of IObjectMemberEvaluator) Implements INetworkVariableChangeableType.GetIncludedTypes
      Dim res As New System.Collections.Generic.List(Of IObjectMemberEvaluator)()
      ' Only SNVT_tod_event and SNVT_occupancy are offered as types for the calendar output.
      res.Add(New GenericObjectMemberEvaluator(Of String)("SNVT_tod_event", "Name"))
      res.Add(New GenericObjectMemberEvaluator(Of String)("SNVT_occupancy", "Name"))

      Return res
    End Function

    Private Function GetExcludedTypes() As System.Collections.Generic.List(Of IObjectMemberEvaluator) Implements INetworkVariableChangeableType.GetExcludedTypes
      Dim res As New System.Collections.Generic.List(Of IObjectMemberEvaluator)()
      res.Add(New StaticObjectMemberEvaluator(True))

      Return res
    End Function

    Private Sub TransformCalendarXmlToBinary()
      Dim service As ICalendarTransformService = Nothing
      If DevicePlatform IsNot Nothing Then
        service = DevicePlatform.GetService(Of ICalendarTransformService)()
      End If

      ' With no transform service or an empty XML, this does nothing and the binary keeps its
      ' previous value.
      If (service IsNot Nothing AndAlso Not String.IsNullOrEmpty(XmlConfiguration.Value)) Then
        Try
          BinaryConfiguration.Value = service.TransformCalendarXmlToBinary(XmlConfiguration.Value)
        Catch ex As Exception
          ' The message shows the calendar number as 1-based, so index 0 reads "calendar 1". The
          ' original error is kept as the inner exception.
          Throw New InvalidConfigurationException(String.Format("There are some errors in the configuration of the calendar {0} that prevent sending it to the controller.", Index + 1), ex)
        End Try
      End If
    End Sub

    ''' <summary>
    ''' Validate the configuration of the resource and modify it in order to obtain a valid configuration.
    ''' </summary>
    ''' <param name="platform">The platform where the resource will be deployed.</param>
    ''' <exception cref="InvalidConfigurationException">Throws an
    ''' <see cref="InvalidConfigurationException"/> if the resource cannot be deployed and exports to the
    ''' platform.</exception>
    Public Overrides Sub ValidateConfiguration(ByVal platform As Platforms.Platform)
      MyBase.ValidateConfiguration(platform)

      ' Running the transform during validation reports XML errors before anything is sent to the
      ' controller.
      Me.TransformCalendarXmlToBinary()
    End Sub

    ''' <summary>
    ''' Configures the resource from a calendar info.
    ''' </summary>
    ''' <param name="calendarInfo">The calendar info.</param>
    Private Sub ConfigureFromCalendarInfo(ByVal calendarInfo As Common.ScheduleFileInfo) Implements Common.ICalendarResource.ConfigureFromCalendarInfo
      XmlConfiguration.Value = calendarInfo.XmlConfiguration
      ' The value is saved immediately after assignment so the imported schedule is kept.
      XmlConfiguration.Save()
    End Sub ' ConfigureFromCalendarInfo

  End Class ' ShortStackCalendarResource

  ''' <summary>
  ''' Represents the ShortStack Real Time Clock Resource.
  ''' </summary>
  <Serializable()> <Description("Real Time Clock")> <DefaultResourceMode(ResourceMode.SingleIndex Or ResourceMode.SingleResource Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed)> <ResourceConfigurationInfo("RTC")> _
  Public Class ShortStackRealTimeClockResource

    Inherits ShortStackResource

#Region "properties"
    ''' <summary>
    ''' Returns the DayLightSaving time structure.
    ''' </summary>
    Public ReadOnly Property DaylightSavingTimeParameters() As DrfConfigurationProperty
      Get
        Return CType(Properties("DaylightSavingTimeParameters"), DrfConfigurationProperty)
      End Get
    End Property

    ''' <summary>
    ''' Gets the start week which define start day of daylight saving time 
    ''' </summary>
    Public ReadOnly Property DstWeekStart() As Drf.TreeNodeBase
      Get
        Return DaylightSavingTimeParameters.ValueNode.Nodes("RankStart")
      End Get
    End Property ' DstWeekStart

    ''' <summary>
    ''' Gets the start day which define start day of daylight saving time 
    ''' </summary>
    Public ReadOnly Property DstDayStart() As Drf.TreeNodeBase
      Get
        Return DaylightSavingTimeParameters.ValueNode.Nodes("DayStart")
      End Get
    End Property ' DstDayStart

    ''' <summary>
    ''' Gets the start month which define start day of daylight saving time 
    ''' </summary>
    Public ReadOnly Property DstMonthStart() As Drf.TreeNodeBase
      Get
        Return DaylightSavingTimeParameters.ValueNode.Nodes("MonthStart")
      End Get
    End Property ' DstMonthStart

    ''' <summary>
    ''' Gets the start hour which define start day of daylight saving time 
    ''' </summary>
    Public ReadOnly Property DstHourStart() As Drf.TreeNodeBase
      Get
        Return DaylightSavingTimeParameters.ValueNode.Nodes("HourStart")
      End Get
    End Property ' DstHourStart

    ''' <summary>
    ''' Gets the start minute which define start day of daylight saving time 
    ''' </summary>
    Public ReadOnly Property DstMinuteStart() As Drf.TreeNodeBase
      Get
        Return DaylightSavingTimeParameters.ValueNode.Nodes("MinuteStart")
      End Get
    End Property ' DstMinuteStart

    ''' <summary>
    ''' Gets the stop week which define end day of daylight saving time 
    ''' </summary>
    Public ReadOnly Property DstWeekStop() As Drf.TreeNodeBase
      Get
        Return DaylightSavingTimeParameters.ValueNode.Nodes("RankStop")
      End Get
    End Property ' DstWeekStop

    ''' <summary>
    ''' Gets the stop day which define end day of daylight saving time 
    ''' </summary>
    Public ReadOnly Property DstDayStop() As Drf.TreeNodeBase
      Get
        Return DaylightSavingTimeParameters.ValueNode.Nodes("DayStop")
      End Get
    End Property ' DstDayStop

    ''' <summary>
    ''' Gets the stop month which define end day of daylight saving time 
    ''' </summary>
    Public ReadOnly Property DstMonthStop() As Drf.TreeNodeBase
      Get
        Return DaylightSavingTimeParameters.ValueNode.Nodes("MonthStop")
      End Get
    End Property ' DstMonthStop

    ''' <summary>
    ''' Gets the stop hour which define end day of daylight saving time 
    ''' </summary>
    Public ReadOnly Property DstHourStop() As Drf.TreeNodeBase
      Get
        Return DaylightSavingTimeParameters.ValueNode.Nodes("HourStop")
      End Get
    End Property ' DstHourStop

    ''' <summary>
    ''' Gets the stop minute which define end day of daylight saving time 
    ''' </summary>
    Public ReadOnly Property DstMinuteStop() As Drf.TreeNodeBase
      Get
        Return DaylightSavingTimeParameters.ValueNode.Nodes("MinuteStop")
      End Get
    End Property ' DstMinuteStop

    ''' <summary>
    ''' Gets the offset in minutes to apply for the daylight saving time 
    ''' </summary>
    Public ReadOnly Property DstMinuteOffset() As Drf.TreeNodeBase
      Get
        Return DaylightSavingTimeParameters.ValueNode.Nodes("MinuteOffset")
      End Get
    End Property ' DstMinuteOffset

    ''' <summary>
    ''' Gets a flag indicating whether or not the daylight saving time is enabled
    ''' </summary>
    Public ReadOnly Property DstEnabled() As Drf.TreeNodeBase
      Get
        Return DaylightSavingTimeParameters.ValueNode.Nodes("Enable")
      End Get
    End Property ' DstEnabled

    ''' <summary>
    ''' Returns the maximum send time property.
    ''' </summary>
    Public ReadOnly Property CovPeriod() As DrfConfigurationProperty
      Get
        Return CType(Properties("CovPeriod"), DrfConfigurationProperty)
      End Get
    End Property ' CovPeriod

    ''' <summary>
    ''' Returns the minimum send time property.
    ''' </summary>
    Public ReadOnly Property CovMinSendTime() As DrfConfigurationProperty
      Get
        Return CType(Properties("CovMinSendTime"), DrfConfigurationProperty)
      End Get
    End Property

#End Region

#Region "ctors"

    Public Sub New(ByVal index As Integer)
      MyBase.New(index)
    End Sub

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      MyBase.New(info, context)
    End Sub

#End Region

    ''' <summary>
    ''' Initializes the Resource properties
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub InitializeProperties()
      Properties.Add(New DrfConfigurationProperty(Me, "DaylightSavingTimeParameters"))
      Properties.Add(New DrfConfigurationProperty(Me, "CovPeriod"))
      Properties.Add(New DrfConfigurationProperty(Me, "CovMinSendTime"))
    End Sub

    ''' <summary>
    ''' Sets up the resource's bindings
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub InternalSetupResource()
      MyBase.InternalSetupResource()

      ' There is a single RTC resource, so the paths use the fixed object RTC and the variable
      ' nvoTimeDate.
      ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(DaylightSavingTimeParameters, String.Format("LonMarkObjects:ProgrammaticName=RTC/ConfigurationProperties:ProgrammaticName=UCPTdst")))
      ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(CovPeriod, String.Format("LonMarkObjects:ProgrammaticName=RTC/NetworkVariables:ProgrammaticName=nvoTimeDate/ConfigurationProperties:ProgrammaticName=SCPTmaxSendTime")))
      ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(CovMinSendTime, String.Format("LonMarkObjects:ProgrammaticName=RTC/NetworkVariables:ProgrammaticName=nvoTimeDate/ConfigurationProperties:ProgrammaticName=SCPTminSendTime")))

      Dim service As ILonService = DevicePlatform.Device.GetService(Of ILonService)()

      CovMinSendTime.Format = New TypeFormatInfo("SCPTminSendTime", service.ProgramId)
      CovPeriod.Format = New TypeFormatInfo("SCPTmaxSendTime", service.ProgramId)
      DaylightSavingTimeParameters.Format = New TypeFormatInfo("UCPTdst", service.ProgramId)

      If IsNew Then
        ' Daylight-saving defaults come from the local time zone, looked up by its standard name,
        ' and are applied only to a new resource.
        Dim zoneInfo As Braretix.Shared.Tools.TimeZoneInfo = Braretix.Shared.Tools.TimeZoneInfo.FromStandardName(TimeZone.CurrentTimeZone.StandardName)
        If zoneInfo IsNot Nothing Then
          DstDayStart.Value = zoneInfo.DaylightDate.DayOfWeek
          DstDayStop.Value = zoneInfo.StandardDate.DayOfWeek
          DstEnabled.Value = True
          DstHourStart.Value = zoneInfo.DaylightDate.Hour
          DstHourStop.Value = zoneInfo.StandardDate.Hour
          ' The bias is negated, so a bias of -60 gives an offset of 60 minutes, the same as the
          ' fallback.
          DstMinuteOffset.Value = -1 * zoneInfo.DaylightBias
          DstMonthStart.Value = zoneInfo.DaylightDate.Month
          DstMonthStop.Value = zoneInfo.StandardDate.Month
          ' "/" is floating-point division here, so Ceiling gives the week rank. Days 1 to 7 give
          ' 1, and days 8 to 14 give 2.
          DstWeekStart.Value = Math.Ceiling(zoneInfo.DaylightDate.Day / 7)
          DstWeekStop.Value = Math.Ceiling(zoneInfo.StandardDate.Day / 7)
        Else
          ' With an unknown zone the fallback applies: from the second Sunday of March to the
          ' first Sunday of November, at 2:00 both ways, with a 60-minute offset.
          DstDayStart.Value = DayOfWeek.Sunday
          DstDayStop.Value = DayOfWeek.Sunday
          DstEnabled.Value = True
          DstHourStart.Value = 2
          DstHourStop.Value = 2
          DstMinuteOffset.Value = 60
          DstMonthStart.Value = MonthOfYear.March
          DstMonthStop.Value = MonthOfYear.November
          DstWeekStart.Value = WeekRankOfMonth.Second
          DstWeekStop.Value = WeekRankOfMonth.First
        End If

        ' The values are in seconds, so 600 gives a 10-minute maximum and 10 gives a 10-second
        ' minimum. Save persists them together with the daylight-saving defaults.
        CovPeriod.Value = 600 '10 minutes by default
        CovMinSendTime.Value = 10

        Save()
      End If
    End Sub

  End Class

End Namespace
