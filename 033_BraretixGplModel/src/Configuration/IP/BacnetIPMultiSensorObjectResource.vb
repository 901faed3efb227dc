' Configures one channel of a BACnet IP multi-sensor as a BACnet object whose object type,
' engineering unit, output format and alarm kind follow the chosen input type.
' InitializeProperties registers every setting by name in the shared Properties collection, and
' each typed accessor casts back out of it by the same key. The change handlers keep the settings
' in step. A new input type picks a unit and an alarm, and a new unit rebuilds ResourceFormat and
' the base units of the COV increment and alarm limits. A new format writes its unit back into
' ObjectUnit, with m_ManualChange stopping that write from looping. Module-related names come from
' a relationship in which an IPMultiSensorResource is the source.
Imports System.ComponentModel
Imports System.Runtime.Serialization

Imports Braretix.Gpl.Model.Shapes.Blocks.IP
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite.Xml

Imports Braretix.Shared.Collections
Imports Braretix.Shared.Tools
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Properties

Namespace Configuration.IP
  <Serializable>
  <DescriptionAttribute("Multi Sensor Object")>
  <Common.ResourceConfigurationInfoAttribute("BacnetMultiSensorObject")>
  <DefaultResourceMode(ResourceMode.DeltaResource Or ResourceMode.SandboxHardwareIPModule Or ResourceMode.Normal Or ResourceMode.Standard)>
  <ResourceBlockInfo(GetType(IPMultiSensor))>
  <ObjectXmlReader(GetType(BacnetIPMultiSensorObjectResourceXmlReader))>
  <ObjectXmlWriter(GetType(BacnetIPMultiSensorObjectResourceXmlWriter))>
  Public Class BacnetIPMultiSensorObjectResource : Inherits BacnetIPObjectResource
    Implements Common.ICovSubscribableObject, IBacnetIPAlarmProvider

    ''' <summary>
    ''' Keys into Properties; InitializeProperties and every accessor must use the same string, so
    ''' renaming one constant breaks the cast lookups together.
    ''' </summary>
    Private NotInheritable Class Members
      Public Const InputType As String = "InputType"
      Public Const BroadcastMode As String = "BroadcastMode"
      Public Const CovMinSendTime As String = "CovMinSendTime"
      Public Const CovPeriod As String = "CovPeriod"
      Public Const ControllerSpecific As String = "ControllerSpecific"
      Public Const ObjectUnit As String = "ObjectUnit"
      Public Const CovIncrement As String = "CovIncrement"
      Public Const Alarm As String = "Alarm"
    End Class

    ''' <summary>
    ''' Re-entrancy guard set only while OnPropertyChanged writes ObjectUnit from a new
    ''' ResourceFormat; while it is True, ShouldHandleChange ignores every change. Not serialized,
    ''' so a deserialized instance starts with False.
    ''' </summary>
    <NonSerialized>
    Private m_ManualChange As Boolean

#Region " Properties "
    ''' <summary>
    ''' Interface view that returns Nothing when the key is not registered, instead of indexing
    ''' Properties directly as the public CovMinSendTime accessor does.
    ''' </summary>
    Private ReadOnly Property CovSubscribableMinSendTime As ObjectProperty Implements Common.ICovSubscribableObject.CovMinSendTime
      Get
        If Properties.Contains(Members.CovMinSendTime) Then
          Return Properties(Members.CovMinSendTime)
        Else
          Return Nothing
        End If
      End Get
    End Property

    Private ReadOnly Property CovSubscribablePeriod As ObjectProperty Implements Common.ICovSubscribableObject.CovPeriod
      Get
        If Properties.Contains(Members.CovPeriod) Then
          Return Properties(Members.CovPeriod)
        Else
          Return Nothing
        End If
      End Get
    End Property

    ''' <summary>
    ''' The default is stored as the Integer value of the enum member.
    ''' </summary>
    <DefaultValue(CInt(IPMultiSensorInputType.SensorTemperature))>
    <Browsable(False)>
    <ValueRepresentation(ValueRepresentation.UseDefaultValueRepresentation)>
    Public ReadOnly Property InputType As GenericProperty(Of IPMultiSensorInputType)
      Get
        Return DirectCast(Properties(Members.InputType), GenericProperty(Of IPMultiSensorInputType))
      End Get
    End Property


    <Category("BACnet Properties")>
    <DisplayName("Broadcast mode")>
    <ValueRepresentation(ValueRepresentation.UseDefaultValueRepresentation)>
    <DefaultValue(CInt(BacnetIPNetworkValueBroadcastMode.None))>
    <ResourceDrivenUserTrigger(True)>
    Public ReadOnly Property BroadcastMode As GenericProperty(Of BacnetIPNetworkValueBroadcastMode)
      Get
        Return DirectCast(Properties(Members.BroadcastMode), GenericProperty(Of BacnetIPNetworkValueBroadcastMode))
      End Get
    End Property

    <Category("BACnet Properties")>
    <DisplayName("COV min send time")>
    <DefaultValue(5)>
    Public Overridable ReadOnly Property CovMinSendTime As PropertyWithUnits(Of Integer)
      Get
        Return DirectCast(Properties(Members.CovMinSendTime), PropertyWithUnits(Of Integer))
      End Get
    End Property

    ''' <summary>
    ''' Shown as the maximum send time and written to XML as CovMaxSendTime, although the member key
    ''' stays CovPeriod.
    ''' </summary>
    <Category("BACnet Properties")>
    <DisplayName("COV max send time")>
    <XmlElementName("CovMaxSendTime")>
    <DefaultValue(300)>
    Public Overridable ReadOnly Property CovPeriod As PropertyWithUnits(Of Integer)
      Get
        Return DirectCast(Properties(Members.CovPeriod), PropertyWithUnits(Of Integer))
      End Get
    End Property

    <Category("General")>
    <DisplayName("Controller specific")>
    <XmlVisible(False)>
    <DefaultValue(False)>
    <Reportable(True, 25, "Controller Specific")>
    Public ReadOnly Property ControllerSpecific As GenericProperty(Of Boolean)
      Get
        Return DirectCast(Properties(Members.ControllerSpecific), GenericProperty(Of Boolean))
      End Get
    End Property

    ''' <summary>
    ''' Computed on every read from InputType: SensorMotion yields BinaryInput, and every other
    ''' input type yields AnalogInput.
    ''' </summary>
    Public Overrides ReadOnly Property ObjectType As ObjectType
      Get
        Select Case InputType.Value
          Case IPMultiSensorInputType.SensorMotion
            Return Braretix.Network.Data.Bacnet.ObjectType.BinaryInput
          Case Else
            Return Braretix.Network.Data.Bacnet.ObjectType.AnalogInput
        End Select
      End Get
    End Property

    <Category("BACnet Properties")>
    <DisplayName("Units")>
    <XmlElementName("Units")>
    <ValueRepresentation(ValueRepresentation.UseDefaultValueRepresentation)>
    <DefaultValue(CInt(EngineeringUnits.NoUnits))>
    Public ReadOnly Property ObjectUnit As GenericProperty(Of EngineeringUnits)
      Get
        Return DirectCast(Properties(Members.ObjectUnit), GenericProperty(Of EngineeringUnits))
      End Get
    End Property

    <Category("BACnet Properties")>
    <DisplayName("COV increment")>
    <DefaultValue(1)>
    Public ReadOnly Property CovIncrement As PropertyWithUnits(Of Single)
      Get
        Return DirectCast(Properties(Members.CovIncrement), PropertyWithUnits(Of Single))
      End Get
    End Property

    <Category("Alarm")>
    <MergeInParent(True)>
    <XmlElementName("")>
    Public ReadOnly Property AlarmProperty As GenericProperty(Of BacnetIPAlarm) Implements IBacnetIPAlarmProvider.AlarmProperty
      Get
        Return DirectCast(Properties(Members.Alarm), GenericProperty(Of BacnetIPAlarm))
      End Get
    End Property

    Public ReadOnly Property AlarmEnabled As Boolean Implements IBacnetIPAlarmProvider.AlarmEnabled
      Get
        ' False when no alarm instance is set, so callers need not check for Nothing first.
        Return AlarmProperty.Value IsNot Nothing AndAlso AlarmProperty.Value.Enabled.Value
      End Get
    End Property

#End Region

    Public Overrides ReadOnly Property SummarizedObjectIdentification As String
      Get
        ' Index is zero-based, so index 0 gives "MSI1".
        Return "MSI" & CStr(Index + 1)
      End Get
    End Property

    Public Sub New(ByVal index As Integer)
      MyBase.New(index)
    End Sub

    ''' <summary>
    ''' Deserialization constructor; the fields are restored by the base class.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      MyBase.New(info, context)
    End Sub

#Region "Properties initialization"
    Protected Overrides Sub InitializeProperties()
      MyBase.InitializeProperties()

      Properties.Add(New GenericProperty(Of IPMultiSensorInputType)(Me, Members.InputType))
      Properties.Add(New GenericProperty(Of BacnetIPNetworkValueBroadcastMode)(Me, Members.BroadcastMode))
      Properties.Add(New PropertyWithUnits(Of Integer)(Me, Members.CovMinSendTime, UnitsManager.GetUnit(EngineeringUnits.Seconds)))
      Properties.Add(New PropertyWithUnits(Of Integer)(Me, Members.CovPeriod, UnitsManager.GetUnit(EngineeringUnits.Seconds)))
      Properties.Add(New PropertyWithUnits(Of Single)(Me, Members.CovIncrement))
      Properties.Add(New GenericProperty(Of EngineeringUnits)(Me, Members.ObjectUnit))
      ' Creates sub-instance of alarm property
      Properties.Add(New GenericProperty(Of BacnetIPAlarm)(Me, Members.Alarm, New BacnetIPAnalogAlarm))
      ' Links the alarm back to its owner; OnResourcePropertyChanged keeps this link correct when
      ' the alarm instance is replaced.
      AlarmProperty.Value.SetResource(Me)


      ' Moves Tags to a position computed from the alarm entry's index minus one, so this must run
      ' after the alarm has been added.
      Properties.MoveItemToIndex(Tags, Properties.IndexOf(AlarmProperty) - 1)

      ' Unit cannot be changed
      CovPeriod.FreezeUnits = True
      CovMinSendTime.FreezeUnits = True
      CovIncrement.FreezeUnits = True


      ' Runs last, so the trending entries come after the alarm in the property order.
      InitializeTrendingProperties()

    End Sub
#End Region

    ''' <summary>
    ''' Fills in a temperature unit only when none is set, so a unit the user already chose is kept.
    ''' Example: a metric project with SensorTemperature and NoUnits gets DegreesCelsius, which is
    ''' then saved.
    ''' </summary>
    Protected Overrides Sub InternalSetupResource()
      MyBase.InternalSetupResource()

      If ObjectUnit.Value = EngineeringUnits.NoUnits Then
        If InputType.Value = IPMultiSensorInputType.SensorTemperature OrElse InputType.Value = IPMultiSensorInputType.RemoteTemperature Then
          Dim units As EngineeringUnits = If(Project.MeasurementSystem = MeasurementSystem.Metric, EngineeringUnits.DegreesCelsius, EngineeringUnits.DegreesFahrenheit)
          ObjectUnit.Value = units
          ObjectUnit.Save()
        End If
      End If
    End Sub

    ''' <summary>
    ''' Rejects events raised during a manual unit write and events whose old and new values are
    ''' equal; Object.Equals also treats two Nothing values as equal.
    ''' </summary>
    Protected Function ShouldHandleChange(ByVal e As PropertyValueChangedEventArgs) As Boolean
      If m_ManualChange Then
        Return False
      ElseIf Object.Equals(e.RootEvent.OldValue, e.RootEvent.NewValue) Then
        Return False
      End If
      Return True
    End Function

    Protected Overrides Sub OnPropertyChanged(ByVal e As PropertyChangedEventArgs)
      MyBase.OnPropertyChanged(e)

      ' Reacts only to ResourceFormat changes that this method did not cause itself.
      If e.PropertyName = NameOf(ResourceFormat) AndAlso Not m_ManualChange Then
        m_ManualChange = True
        Try
          If TypeOf e.NewValue Is Shapes.Blocks.EngineeringUnitsFormat Then
            Dim portFormat As Shapes.Blocks.EngineeringUnitsFormat = DirectCast(e.NewValue, Shapes.Blocks.EngineeringUnitsFormat)
            ' Only unit ids that fit in a byte are copied into ObjectUnit; a larger id leaves the
            ' unit and the ranges untouched.
            If CInt(portFormat.Units.Id) <= Byte.MaxValue Then
              ' Change property value (will automatically call ResourceFormat property (with m_ManualChange set to True) and set it with the same value
              ObjectUnit.Value = portFormat.Units.Id
              ObjectUnit.Save()
              UpdateConfigurationUnitsAndRanges()
            End If
          End If
        Finally
          ' Clears the guard even if saving or updating the ranges throws, so later changes are
          ' handled again.
          m_ManualChange = False
        End Try
      End If
    End Sub

    Protected Overrides Sub OnResourcePropertyChanged(ByVal e As ResourcePropertyChangedEventArgs)
      MyBase.OnResourcePropertyChanged(e)
      ' When the alarm instance is replaced, the old one is detached and the new one is attached,
      ' so only the current alarm points at this resource.
      If e.RootEvent.Property Is AlarmProperty AndAlso Not Object.Equals(e.RootEvent.OldValue, e.RootEvent.NewValue) Then
        If e.RootEvent.OldValue IsNot Nothing Then
          DirectCast(e.RootEvent.OldValue, BacnetIPAlarm).SetResource(Nothing)
        End If
        If e.RootEvent.NewValue IsNot Nothing Then
          DirectCast(e.RootEvent.NewValue, BacnetIPAlarm).SetResource(Me)
        End If
      End If

      If ShouldHandleChange(e) Then
        Select Case True
          ' InputType changed
          Case e.RootEvent.Property Is InputType
            ' Every type except motion uses an analog alarm. It is put back before the unit changes,
            ' because the unit change updates the analog alarm limits.
            If InputType.Value <> IPMultiSensorInputType.SensorMotion AndAlso Not TypeOf AlarmProperty.Value Is BacnetIPAnalogAlarm Then
              AlarmProperty.Value = New BacnetIPAnalogAlarm()
            End If
            Select Case InputType.Value
              Case IPMultiSensorInputType.SensorTemperature, IPMultiSensorInputType.RemoteTemperature
                ' With no project attached, the unit is left unchanged for temperature types.
                If Project IsNot Nothing Then
                  ObjectUnit.Value = If(Project.MeasurementSystem = MeasurementSystem.Metric, EngineeringUnits.DegreesCelsius, EngineeringUnits.DegreesFahrenheit)
                End If
              Case IPMultiSensorInputType.SensorIlluminance
                ' Example: switching to SensorIlluminance sets the unit to Lux, whatever the
                ' measurement system.
                ObjectUnit.Value = EngineeringUnits.Lux
              Case IPMultiSensorInputType.SensorMotion
                ObjectUnit.Value = EngineeringUnits.NoUnits
                ' Motion is a plain on/off value, so it gets no unit and a boolean format.
                ResourceFormat = New Shapes.Blocks.BooleanFormat
                ' Cast to BacnetIPBinaryAlarm in order to force Alarm main type to boolean
                If Not TypeOf AlarmProperty.Value Is BacnetIPBInaryAlarm Then
                  AlarmProperty.Value = New BacnetIPBInaryAlarm()
                End If

            End Select
            ' Marks CovIncrement and ObjectUnit with False for motion and True for every other
            ' input type.
            CovIncrement.AddAttribute(New OperationalAttribute(InputType.Value <> IPMultiSensorInputType.SensorMotion))
            ObjectUnit.AddAttribute(New OperationalAttribute(InputType.Value <> IPMultiSensorInputType.SensorMotion))

            ' ObjectUnit changed
          Case e.RootEvent.Property Is ObjectUnit
            ' The format is rebuilt only when automatic updates are allowed; NoUnits clears it.
            ' The units and ranges below are updated in both cases.
            If ShouldAutoUpdateProperties() Then
              If ObjectUnit.Value = EngineeringUnits.NoUnits Then
                ResourceFormat = Nothing
              Else
                ResourceFormat = New Shapes.Blocks.EngineeringUnitsFormat(UnitsManager.GetUnit(ObjectUnit.Value))
              End If
            End If

            UpdateConfigurationUnitsAndRanges()
        End Select
      End If
    End Sub

    ''' <summary>
    ''' Returns Nothing for NoUnits, which clears the base unit on the properties that receive it.
    ''' </summary>
    Private Function GetObjectUnit() As Unit
      Dim newUnit As Unit = Nothing
      If ObjectUnit.Value <> EngineeringUnits.NoUnits Then
        newUnit = UnitsManager.GetUnit(ObjectUnit.Value)
      End If
      Return newUnit
    End Function

    Private Sub UpdateConfigurationUnitsAndRanges()
      UpdateDefaultValueUnitAndRange()
      UpdateAlarmUnitAndRange()
    End Sub

    Private Sub UpdateDefaultValueUnitAndRange()
      CovIncrement.SetBaseUnits(GetObjectUnit())
    End Sub

    ''' <summary>
    ''' The high limit, low limit and dead band all take the object's unit, so they are always
    ''' expressed in the same unit as the value.
    ''' </summary>
    Private Sub UpdateAlarmUnitAndRange()
      DirectCast(AlarmProperty.Value, BacnetIPAnalogAlarm).HighLimit.SetBaseUnits(GetObjectUnit())
      DirectCast(AlarmProperty.Value, BacnetIPAnalogAlarm).LowLimit.SetBaseUnits(GetObjectUnit())
      DirectCast(AlarmProperty.Value, BacnetIPAnalogAlarm).DeadBand.SetBaseUnits(GetObjectUnit())
    End Sub

    ''' <summary>
    ''' Only the temperature input types follow the measurement system; Lux and NoUnits are kept.
    ''' Example: switching to imperial turns DegreesCelsius into DegreesFahrenheit and saves it.
    ''' </summary>
    Public Overrides Sub ChangeMeasurementSystem(ByVal newSystem As MeasurementSystem)
      MyBase.ChangeMeasurementSystem(newSystem)
      If InputType.Value = IPMultiSensorInputType.SensorTemperature OrElse InputType.Value = IPMultiSensorInputType.RemoteTemperature Then
        ObjectUnit.Value = If(newSystem = MeasurementSystem.Metric, EngineeringUnits.DegreesCelsius, EngineeringUnits.DegreesFahrenheit)
        ObjectUnit.Save()
      End If
    End Sub

    Public Function GetModuleResource() As IPMultiSensorResource
      ' Takes the first relationship in which this object is the target and the source is an
      ' IPMultiSensorResource; with none, the result is Nothing.
      Dim relation As ResourceRelationship = GetRelationsAsTarget(GetType(IPMultiSensorResource)).FirstOrDefault()
      If relation IsNot Nothing Then
        Return DirectCast(relation.FromResource, IPMultiSensorResource)
      End If
      Return Nothing
    End Function

    Public Function GetModuleNameToDisplay() As String
      Dim moduleResource As IPMultiSensorResource = GetModuleResource()
      If moduleResource IsNot Nothing Then
        Return moduleResource.Name
      End If
      ' With no owning module, the name is empty rather than Nothing.
      Return String.Empty
    End Function

    Public Function GetModuleNumber() As Integer
      Dim moduleResource As IPMultiSensorResource = GetModuleResource()
      If moduleResource IsNot Nothing Then
        ' Module numbers are one-based, so 0 means that no module is related.
        Return moduleResource.Index + 1
      End If
      Return 0
    End Function

    Public Overrides Function GetDefaultNameToDisplay() As String
      Dim module1 As IPMultiSensorResource = GetModuleResource()
      If module1 Is Nothing Then
        Return MyBase.GetDefaultNameToDisplay()
      End If
      ' Combines the module name with the description of the input type member, falling back to
      ' the base name when no module is found.
      Return module1.Name & " " & EnumTools.GetEnumMemberDescription(GetType(IPMultiSensorInputType), InputType.Value)
    End Function
  End Class


End Namespace
