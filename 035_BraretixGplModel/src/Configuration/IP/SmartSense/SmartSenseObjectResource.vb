' Models one sensor input of a SmartSense module as a BACnet object resource: its InputType
' decides the BACnet object type, the engineering unit, the format, the kind of alarm and how the
' default value is chosen. Changes move through two handlers. OnPropertyChanged copies a new
' ResourceFormat's unit into ObjectUnit. OnResourcePropertyChanged reacts to InputType and
' ObjectUnit, and an ObjectUnit change can rebuild ResourceFormat. The m_ManualChange flag is
' shared by both handlers so that one sync does not restart the other. A static helper maps
' between input types, internal value indexes and model types through enum member attributes. The
' XML writer hides units and COV increment for non-analog objects and adds the module number.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.Serialization
Imports System.Xml
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Customizer.Configuration.Common
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.IP.SmartSense
Imports Braretix.Gpl.Model.Templates
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Collections
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools
Imports Braretix.Shared.Xml
Imports Image = System.Drawing.Image

Namespace Configuration.IP.SmartSense

    ''' <summary>
    ''' Represents a BLE Room Device Object Resource.
    ''' </summary>
    <Serializable()> _
    <Description("BLE Room Device Object")>
    <IncludeInStatistics(True, True)> _
    <DefaultResourceMode(ResourceMode.BacnetIp Or ResourceMode.BacnetMstp Or ResourceMode.Modbus)> _
    <ResourceConfigurationInfo("SmartSenseObject")> _
    <Braretix.Gpl.Model.Configuration.ResourceBlockInfo(GetType(SmartSenseModule))>
    <ObjectXmlReader(GetType(SmartSenseObjectResourceXmlReader))> _
    <ObjectXmlWriter(GetType(SmartSenseObjectResourceXmlWriter))> _
    Public Class SmartSenseObjectResource

        Inherits BacnetIPObjectResource
        Implements ICovSubscribableObject, IBacnetIPAlarmProvider, ICustomTrendLogIdProvider

#Region "Constants"

        ''' <summary>
        ''' Minimum (decimal value) for Identifier
        ''' </summary>
        Public Const MinIdentifier As Integer = 9000
        ''' <summary>
        ''' Maximum (decimal value) for Identifier
        ''' </summary>
        Public Const MaxIdentifier As Integer = 9999

#End Region

#Region "Fields"

        ' Disable the OnPropertyChanged logic if ResourceFormat is set from already changed units.
        <NonSerialized>
        Dim m_ManualChange As Boolean

#End Region

#Region "Properties"

        ''' <summary>
        ''' Explicit interface implementation that looks the entry up by name and returns Nothing
        ''' instead of failing when the collection lacks it. InitializeProperties adds the entry, so
        ''' after setup the lookup normally finds it.
        ''' </summary>
        Private ReadOnly Property CovSubscribableCovMinSendTime As Braretix.Shared.Properties.ObjectProperty Implements Braretix.Gpl.Model.Configuration.Common.ICovSubscribableObject.CovMinSendTime
            Get
                If Me.Properties.Contains("CovMinSendTime") Then
                    Return Me.Properties("CovMinSendTime")
                End If

                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Same lookup pattern as CovMinSendTime, for the entry the interface calls CovPeriod. That
        ''' entry is shown to users as the COV max send time.
        ''' </summary>
        Private ReadOnly Property CovSubscribableCovPeriod As Braretix.Shared.Properties.ObjectProperty Implements Braretix.Gpl.Model.Configuration.Common.ICovSubscribableObject.CovPeriod
            Get
                If Me.Properties.Contains("CovPeriod") Then
                    Return Me.Properties("CovPeriod")
                End If

                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Hidden from the property grid; the other handlers branch on its value to pick object
        ''' type, unit, format and alarm.
        ''' </summary>
        <Browsable(False)>
        <DefaultValue(0)>
        <ValueRepresentation(ValueRepresentation.Enum)>
        Public ReadOnly Property InputType As GenericProperty(Of SmartSenseInputType)
            Get
                Return Me.Properties("InputType")
            End Get
        End Property

        <Category("BACnet Properties")>
        <DisplayName("Broadcast mode")>
        <DefaultValue(0)>
        <ValueRepresentation(ValueRepresentation.Enum)>
        <ResourceDrivenUserTrigger(True)>
        Public ReadOnly Property BroadcastMode As GenericProperty(Of BacnetIPNetworkValueBroadcastMode)
            Get
                Return Me.Properties("BroadcastMode")
            End Get
        End Property

        <Category("BACnet Properties")>
        <DisplayName("COV min send time")>
        <DefaultValue(5)>
        Public Overridable ReadOnly Property CovMinSendTime As PropertyWithUnits(Of Integer)
            Get
                Return Me.Properties("CovMinSendTime")
            End Get
        End Property

        ''' <summary>
        ''' The property is named CovPeriod in code but is read and written in XML under the element
        ''' name CovMaxSendTime.
        ''' </summary>
        <Category("BACnet Properties")>
        <DisplayName("COV max send time")>
        <XmlElementName("CovMaxSendTime")>
        <DefaultValue(300)>
        Public Overridable ReadOnly Property CovPeriod As PropertyWithUnits(Of Integer)
            Get
                Return Me.Properties("CovPeriod")
            End Get
        End Property

        ''' <summary>
        ''' Kept out of the XML output but still listed in reports.
        ''' </summary>
        <Category("General")>
        <DisplayName("Controller specific")>
        <XmlVisible(False)>
        <DefaultValue(False)>
        <Reportable(True, 25, "Controller Specific")>
        Public ReadOnly Property ControllerSpecific As GenericProperty(Of Boolean)
            Get
                Return Me.Properties("ControllerSpecific")
            End Get
        End Property

        Protected Overrides ReadOnly Property ConfigurableObjectTypes As ObjectType()
            Get
                ' With a VB array bound of 0 the array has one element, left at the enum's default
                ' value. A new array is built on every read.
                Return New ObjectType(0) {}
            End Get
        End Property

        Public Overrides ReadOnly Property ObjectType As ObjectType
            Get
                ' Motion maps to BinaryInput; every other input type, including any value not
                ' listed, maps to AnalogInput. The XML writer uses this result to decide whether
                ' units and COV increment are written.
                Select Case InputType.Value
                    Case SmartSenseInputType.Motion
                        Return Braretix.Network.Data.Bacnet.ObjectType.BinaryInput
                    Case Else
                        Return Braretix.Network.Data.Bacnet.ObjectType.AnalogInput
                End Select
            End Get
        End Property

        <Category("BACnet Properties")>
        <DisplayName("Units")>
        <XmlElementName("Units")>
        <ValueRepresentation(ValueRepresentation.Enum)>
        <DefaultValue(CInt(EngineeringUnits.NO_UNITS))>
        Public ReadOnly Property ObjectUnit As GenericProperty(Of EngineeringUnits)
            Get
                ' Holds the unit as an EngineeringUnits enum. NO_UNITS means no unit:
                ' GetObjectUnit then returns Nothing, and the ObjectUnit handler clears
                ' ResourceFormat.
                Return Me.Properties("ObjectUnit")
            End Get
        End Property

        <Category("BACnet Properties")>
        <DisplayName("COV increment")>
        <DefaultValue(1)>
        Public Overridable ReadOnly Property CovIncrement As PropertyWithUnits(Of Single)
            Get
                Return Me.Properties("CovIncrement")
            End Get
        End Property

        ''' <summary>
        ''' Hidden from both the property grid and the XML output. In XML it would be named
        ''' RelinquishDefault. For Motion inputs its choices come from OnQueryDefaultValueMembers.
        ''' </summary>
        <Browsable(False)>
        <XmlVisible(False)>
        <Category("BACnet Properties")>
        <DisplayName("Default value")>
        <XmlElementName("RelinquishDefault")>
        <DefaultValue(0)>
        Public ReadOnly Property DefaultValue As PropertyWithUnits(Of Single)
            Get
                Return Me.Properties("DefaultValue")
            End Get
        End Property

        <Category("Alarm")>
        <MergeInParent(True)>
        <XmlElementName("")>
        Public ReadOnly Property AlarmProperty As GenericProperty(Of BacnetIPAlarm) Implements IBacnetIPAlarmProvider.AlarmProperty
            Get
                ' The collection entry is stored under the name "Alarm" and cast to the
                ' alarm-typed property. Its value may be an analog or a binary alarm, depending on
                ' InputType.
                Return CType(Me.Properties("Alarm"), GenericProperty(Of BacnetIPAlarm))
            End Get
        End Property

        ''' <summary>
        ''' gets wether or not an alarm is present on this object
        ''' </summary>
        Public ReadOnly Property AlarmEnabled As Boolean Implements IBacnetIPAlarmProvider.AlarmEnabled
            Get
                ' Is False when no alarm object is attached, so ReportableAlarmImage then yields
                ' Nothing without reading Enabled.
                Return Me.AlarmProperty.Value IsNot Nothing AndAlso Me.AlarmProperty.Value.Enabled.Value
            End Get
        End Property

        <Browsable(False)>
        <SerializableProperty(False)>
        <XmlVisible(False)>
        <Reportable(True, 20, "Present Value")>
        <NetworkAccessAttribute()>
        <ReadOnlyProperty(True)>
        Public Overloads ReadOnly Property ReportablePresentValue As GenericProperty(Of String)
            Get
                ' Report-only value: the entry is not serialized, not written to XML and not
                ' browsable. It is looked up under the property's own name.
                Return Me.Properties(NameOf(ReportablePresentValue))
            End Get
        End Property

        <Browsable(False)>
        <SerializableProperty(False)>
        <XmlVisible(False)>
        <Reportable(True, 10, "Format")>
        Public Overloads ReadOnly Property ReportableFormat As CustomGenericProperty(Of String)
            Get
                ' Its value is computed on demand by GetFormatAsString, registered as the getter
                ' in InitializeProperties.
                Return Me.Properties(NameOf(ReportableFormat))
            End Get
        End Property

        <Browsable(False)>
        <SerializableProperty(False)>
        <XmlVisible(False)>
        <Reportable(True, 50, "")>
        Public Overloads ReadOnly Property ReportableTrendLogImage As CustomGenericProperty(Of Image)
            Get
                ' Computed on demand; it yields the trend log image only while trend logging is
                ' enabled.
                Return Me.Properties(NameOf(ReportableTrendLogImage))
            End Get
        End Property

        <Browsable(False)>
        <SerializableProperty(False)>
        <XmlVisible(False)>
        <Reportable(True, 40, "")>
        Public Overloads ReadOnly Property ReportableAlarmImage As CustomGenericProperty(Of Image)
            Get
                ' Computed on demand; it yields the alarm image only while AlarmEnabled is True.
                Return Me.Properties(NameOf(ReportableAlarmImage))
            End Get
        End Property

        Public Overrides ReadOnly Property SummarizedObjectIdentification As String
            Get
                ' Builds a one-based label from the zero-based Index, e.g. Index 0 gives "BRI1"
                ' and Index 11 gives "BRI12".
                Return "BRI" & CStr(Index + 1)
            End Get
        End Property
#End Region

#Region "Constructors"

        ''' <summary>
        ''' Creates a new BLE Room Device Object Resource.
        ''' </summary>
        ''' <param name="index">
        ''' Resource's unique index (0 based).
        ''' </param>
        Public Sub New(index As Integer)
            ' All property setup runs through the base constructor, which in turn uses the
            ' InitializeProperties override below.
            MyBase.New(index)
        End Sub

        ''' <summary>
        ''' Creates a new BLE Room Device Object Resource.
        ''' </summary>
        ''' <param name="info">
        ''' SerializationInfo to use to build this instance.
        ''' </param>
        ''' <param name="context">
        ''' StreamingContext to use to build this instance.
        ''' </param>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            ' Rebuilds the instance from serialized data through the base class. m_ManualChange is
            ' NonSerialized, so it starts as False after deserialization.
            MyBase.New(info, context)
        End Sub

#End Region

#Region "Serialization"

        ''' <summary>
        ''' Initializes resource's properties.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            ' The base properties must exist first. Tags and the alarm entry must both be present
            ' before the reordering and the back-reference steps near the end of this method.
            MyBase.InitializeProperties()
            Me.Properties.Add(New GenericProperty(Of SmartSenseInputType)(Me, "InputType"))
            Me.Properties.Add(New GenericProperty(Of BacnetIPNetworkValueBroadcastMode)(Me, "BroadcastMode"))
            ' COV times are fixed to seconds here. FreezeUnits is set below so that later unit
            ' updates leave them alone.
            Me.Properties.Add(New PropertyWithUnits(Of Integer)(Me, "CovMinSendTime", UnitsManager.GetUnit(EngineeringUnits.SECONDS)))
            Me.Properties.Add(New PropertyWithUnits(Of Integer)(Me, "CovPeriod", UnitsManager.GetUnit(EngineeringUnits.SECONDS)))
            ' Created without a unit; its base unit is set later from ObjectUnit by
            ' UpdateDefaultValueUnitAndRange.
            Me.Properties.Add(New PropertyWithUnits(Of Single)(Me, "CovIncrement"))
            Me.Properties.Add(New GenericProperty(Of EngineeringUnits)(Me, "ObjectUnit"))
            Me.Properties.Add(New PropertyWithUnits(Of Single)(Me, "DefaultValue"))
            ' A new resource starts with an analog alarm. OnResourcePropertyChanged swaps it for a
            ' binary one when InputType becomes Motion.
            Me.Properties.Add(New GenericProperty(Of BacnetIPAlarm)(Me, "Alarm", New BacnetIPAnalogAlarm()))
            Me.Properties.Add(New GenericProperty(Of String)(Me, NameOf(ReportablePresentValue)))
            ' The getter is a method reference, so the format text is recomputed on each read
            ' rather than stored.
            Me.Properties.Add(New CustomGenericProperty(Of String)(Me, NameOf(ReportableFormat), AddressOf GetFormatAsString))
            ' The lambdas read TrendLogEnabled and AlarmEnabled each time the value is requested,
            ' so the images follow the current state.
            Me.Properties.Add(New CustomGenericProperty(Of Image)(Me, NameOf(ReportableTrendLogImage),
                                                                                       Function()
                                                                                           If Not TrendLogEnabled Then Return Nothing
                                                                                           Return TrendLogImage
                                                                                       End Function))
            Me.Properties.Add(New CustomGenericProperty(Of Image)(Me, NameOf(ReportableAlarmImage),
                                                                                       Function()
                                                                                           If Not AlarmEnabled Then Return Nothing
                                                                                           Return AlarmImage
                                                                                       End Function))
            ' Moves the Tags entry to the slot one before the alarm's current index. This works
            ' only because Alarm was added earlier in this method.
            Me.Properties.MoveItemToIndex(Me.Tags, Me.Properties.IndexOf(Me.AlarmProperty) - 1)
            ' Gives the default alarm a back-reference to this resource. OnResourcePropertyChanged
            ' keeps that link up to date when the alarm object is replaced.
            DirectCast(Me.AlarmProperty.Value, IPResourceOwnedComponent).SetResource(Me)
            ' Freezing the units stops these four properties from taking user unit changes. Their
            ' base units come only from code: seconds above, or ObjectUnit through SetBaseUnits.
            Me.CovPeriod.FreezeUnits = True
            Me.CovMinSendTime.FreezeUnits = True
            Me.DefaultValue.FreezeUnits = True
            Me.CovIncrement.FreezeUnits = True

            ' Trending properties are added last, after the alarm and unit setup is complete.
            InitializeTrendingProperties()
        End Sub

        ''' <summary>
        ''' called to initialize information on the resource
        ''' </summary>
        Protected Overrides Sub InternalSetupResource()
            ' Only a SpaceTemp resource whose unit is still NO_UNITS gets a default temperature
            ' unit. Resources whose unit was already set keep it.
            MyBase.InternalSetupResource()

            If ObjectUnit.Value = EngineeringUnits.NO_UNITS AndAlso InputType.Value = SmartSenseInputType.SpaceTemp Then
                'Default to SI or Imp, depending of current setting, when the resource is new
                Dim unit = If(Project.MeasurementSystem = Braretix.Network.Data.MeasurementSystem.SI,
                                          EngineeringUnits.DEG_CELSIUS,
                                          EngineeringUnits.DEG_FAHRENHEIT)
                ' Project.MeasurementSystem is read without a null check here. SI gives
                ' DEG_CELSIUS and any other system gives DEG_FAHRENHEIT. The value is saved at
                ' once.
                Me.ObjectUnit.Value = unit
                Me.ObjectUnit.Save()
            End If
        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' Returns False while a ResourceFormat-to-ObjectUnit sync is in progress, or when the
        ''' value did not actually change. Object.Equals treats two Nothing values as equal, so
        ''' clearing an already empty value is ignored too.
        ''' </summary>
        Protected Function ShouldHandleChange(ByVal e As Braretix.Shared.Properties.PropertyValueChangedEventArgs) As Boolean
            If m_ManualChange Then
                Return False
            End If
            Dim oldValue = e.RootEvent.OldValue
            Dim newValue = e.RootEvent.NewValue
            If Object.Equals(oldValue, newValue) Then
                Return False
            End If

            Return True
        End Function

        Protected Overrides Sub OnPropertyChanged(ByVal e As Model.PropertyChangedEventArgs)
            ' When ResourceFormat changes, its unit id is copied into ObjectUnit. The flag is
            ' raised first so that the ObjectUnit handler skips rebuilding ResourceFormat, which
            ' would otherwise start the sync again.
            MyBase.OnPropertyChanged(e)
            If e.PropertyName = NameOf(ResourceFormat) AndAlso Not m_ManualChange Then
                m_ManualChange = True
                Try
                    ' Only an EngineeringUnitsFormat carries a unit. BooleanFormat, set for
                    ' Motion, or a cleared format leaves ObjectUnit unchanged.
                    If TypeOf e.NewValue Is EngineeringUnitsFormat Then
                        Dim newFormat = DirectCast(e.NewValue, EngineeringUnitsFormat)
                        ' Only unit ids of 255 (Byte.MaxValue) or less are copied. For example, id
                        ' 62 is copied, while id 300 leaves ObjectUnit and the ranges as they
                        ' were.
                        If newFormat.Units.Id <= Byte.MaxValue Then
                            ObjectUnit.Value = newFormat.Units.Id
                            ObjectUnit.Save()

                            ' The default value, COV increment and alarm limits are re-based onto
                            ' the newly copied unit.
                            UpdateConfigurationUnitsAndRanges()
                        End If
                    End If
                Finally
                    ' The Finally block resets the flag even if an exception is thrown, so later
                    ' changes are not silently ignored.
                    m_ManualChange = False
                End Try
            End If
        End Sub

        ''' <summary>
        '''  Called when a property or configurable object changed. 
        ''' </summary>
        ''' <param name="e"></param>
        Protected Overrides Sub OnResourcePropertyChanged(e As ResourcePropertyChangedEventArgs)
            MyBase.OnResourcePropertyChanged(e)

            ' Alarm ownership is handled before ShouldHandleChange, so it runs even during a
            ' manual sync. The replaced alarm drops its back-reference and the new one gets it.
            If e.RootEvent.Property Is AlarmProperty AndAlso Not Equals(e.RootEvent.OldValue, e.RootEvent.NewValue) Then
                If e.RootEvent.OldValue IsNot Nothing Then
                    DirectCast(DirectCast(e.RootEvent.OldValue, BacnetIPAlarm), IPResourceOwnedComponent).SetResource(Nothing)
                End If
                If e.RootEvent.NewValue IsNot Nothing Then
                    DirectCast(DirectCast(e.RootEvent.NewValue, BacnetIPAlarm), IPResourceOwnedComponent).SetResource(Me)
                End If
            End If

            ' Everything below runs only for real value changes made outside a ResourceFormat
            ' sync.
            If Not ShouldHandleChange(e) Then
                Return
            End If

            ' Select Case True runs the first case whose condition is True, comparing the changed
            ' property by reference.
            Select Case True
                Case e.RootEvent.Property Is InputType
                    ' Every type except motion uses an analog alarm. It is put back before the unit
                    ' changes, because the unit change updates the analog alarm limits.
                    If InputType.Value <> SmartSenseInputType.Motion AndAlso TypeOf Me.AlarmProperty.Value Is BacnetIPBInaryAlarm Then
                        Me.AlarmProperty.Value = New BacnetIPAnalogAlarm
                    End If
                    Select Case InputType.Value
                        Case SmartSenseInputType.SpaceTemp
                            ' With no project attached, a SpaceTemp resource keeps its current
                            ' unit. Its default value still loses the enum-choice attribute.
                            If Me.Project IsNot Nothing Then
                                Me.ObjectUnit.Value = If(Project.MeasurementSystem = Braretix.Network.Data.MeasurementSystem.SI,
                                  EngineeringUnits.DEG_CELSIUS,
                                  EngineeringUnits.DEG_FAHRENHEIT)
                            End If
                            ' For analog input types the default value goes back to a plain number
                            ' instead of a list of states.
                            Me.DefaultValue.RemoveAttribute(Of CustomEnumProviderAttribute)()
                        Case SmartSenseInputType.Humidity
                            Me.ObjectUnit.Value = EngineeringUnits.PERCENT
                            Me.DefaultValue.RemoveAttribute(Of CustomEnumProviderAttribute)()
                        Case SmartSenseInputType.CO2
                            Me.ObjectUnit.Value = EngineeringUnits.PARTS_PER_MILLION
                            Me.DefaultValue.RemoveAttribute(Of CustomEnumProviderAttribute)()
                        Case SmartSenseInputType.Motion
                            ' Motion has no unit. The Motion branch then adds an enum-choice
                            ' attribute that names OnQueryDefaultValueMembers, so the default
                            ' value is picked from the format's binary states.
                            Me.ObjectUnit.Value = EngineeringUnits.NO_UNITS
                            Me.DefaultValue.AddAttribute(New CustomEnumProviderAttribute("OnQueryDefaultValueMembers", False, True))
                            ' Setting BooleanFormat raises OnPropertyChanged, but since it is not
                            ' an EngineeringUnitsFormat, ObjectUnit is not changed again.
                            Me.ResourceFormat = New BooleanFormat()
                            ' The alarm is replaced only when it is not already binary, which
                            ' avoids a needless swap and ownership change.
                            If Not TypeOf Me.AlarmProperty.Value Is BacnetIPBInaryAlarm Then
                                Me.AlarmProperty.Value = New BacnetIPBInaryAlarm
                            End If
                        Case SmartSenseInputType.LuxLevel
                            Me.ObjectUnit.Value = EngineeringUnits.LUX
                            Me.DefaultValue.RemoveAttribute(Of CustomEnumProviderAttribute)()
                    End Select

                    ' Both properties are marked operational only for non-Motion types. For Motion
                    ' they are marked non-operational.
                    CovIncrement.AddAttribute(New OperationalAttribute(InputType.Value <> SmartSenseInputType.Motion))
                    ObjectUnit.AddAttribute(New OperationalAttribute(InputType.Value <> SmartSenseInputType.Motion))
                ' Runs for user or code changes of ObjectUnit, except those made by
                ' OnPropertyChanged while m_ManualChange is raised.
                Case e.RootEvent.Property Is Me.ObjectUnit
                    ' ResourceFormat is rebuilt only when ShouldAutoUpdateProperties allows it.
                    ' NO_UNITS clears the format, and any other unit becomes an
                    ' EngineeringUnitsFormat around that unit.
                    If Me.ShouldAutoUpdateProperties() Then
                        If Me.ObjectUnit.Value = EngineeringUnits.NO_UNITS Then
                            Me.ResourceFormat = Nothing
                        Else
                            Me.ResourceFormat = New EngineeringUnitsFormat(UnitsManager.GetUnit(Me.ObjectUnit.Value))
                        End If
                    End If

                    ' Runs even when the format is not rebuilt, so the dependent ranges always
                    ' follow ObjectUnit.
                    UpdateConfigurationUnitsAndRanges()
            End Select

        End Sub

        ''' <summary>
        ''' Maps NO_UNITS to Nothing so that dependent properties get no base unit; any other value
        ''' is resolved through UnitsManager.
        ''' </summary>
        Private Function GetObjectUnit() As Unit
            Dim configNoUnit As Unit = Nothing
            If ObjectUnit.Value <> EngineeringUnits.NO_UNITS Then
                configNoUnit = UnitsManager.GetUnit(ObjectUnit.Value)
            End If

            Return configNoUnit
        End Function

        ''' <summary>
        ''' Default value and COV increment are re-based first, then the alarm limits; both steps
        ''' read the same GetObjectUnit result.
        ''' </summary>
        Private Sub UpdateConfigurationUnitsAndRanges()
            Me.UpdateDefaultValueUnitAndRange()
            Me.UpdateAlarmUnitAndRange()
        End Sub

        ''' <summary>
        ''' COV increment shares the object's unit because it is compared against value changes in
        ''' that unit.
        ''' </summary>
        Private Sub UpdateDefaultValueUnitAndRange()
            Me.DefaultValue.SetBaseUnits(Me.GetObjectUnit())
            Me.CovIncrement.SetBaseUnits(Me.GetObjectUnit())
        End Sub

        ''' <summary>
        ''' Requires the alarm value to be a BacnetIPAnalogAlarm: DirectCast throws for any other
        ''' type. High limit, low limit and dead band all take the object's unit.
        ''' </summary>
        Private Sub UpdateAlarmUnitAndRange()
            DirectCast(Me.AlarmProperty.Value, BacnetIPAnalogAlarm).HighLimit.SetBaseUnits(GetObjectUnit())
            DirectCast(Me.AlarmProperty.Value, BacnetIPAnalogAlarm).LowLimit.SetBaseUnits(GetObjectUnit())
            DirectCast(Me.AlarmProperty.Value, BacnetIPAnalogAlarm).DeadBand.SetBaseUnits(GetObjectUnit())
        End Sub

        Public Overrides Sub ChangeMeasurementSystem(ByVal newSystem As Braretix.Network.Data.MeasurementSystem)
            ' Only SpaceTemp follows the new measurement system. Humidity, CO2, lux and motion
            ' units are unit-free of that choice and stay as they are.
            MyBase.ChangeMeasurementSystem(newSystem)

            If InputType.Value = SmartSenseInputType.SpaceTemp Then
                'Default to SI or Imp, depending of current setting, when the change is done automatically
                Dim unit As EngineeringUnits = CType(CInt(IIf(newSystem = Braretix.Network.Data.MeasurementSystem.SI,
                                                                  EngineeringUnits.DEG_CELSIUS,
                                                                  EngineeringUnits.DEG_FAHRENHEIT)), EngineeringUnits)
                Me.ObjectUnit.Value = unit
                Me.ObjectUnit.Save()
            End If
        End Sub

        ''' <summary>
        ''' Called by name through the enum-choice attribute added for Motion. Each binary state
        ''' from the current format becomes a member, numbered in order from 0; two states give
        ''' members 0 and 1.
        ''' </summary>
        Protected Function OnQueryDefaultValueMembers(ByVal prop As Braretix.Shared.Properties.ObjectProperty) As List(Of PropertyEnumMember)
            Dim members As New List(Of PropertyEnumMember)
            Dim member As Integer = 0
            For Each state In EnumStatesHelper.GetBinaryStatesFromFormat(Me.ResourceFormat, Me.Project)
                members.Add(New PropertyEnumMember(member, state))
                member += 1
            Next
            Return members
        End Function

        Public Function GetModuleResource() As SmartSenseModuleResource
            ' Finds the module through relations that point at this resource and takes the first
            ' one of SmartSenseModuleResource type. The null-conditional operator returns Nothing
            ' when no such relation exists.
            Return DirectCast(Me.GetRelationsAsTarget(GetType(SmartSenseModuleResource)).FirstOrDefault()?.FromResource, SmartSenseModuleResource)
        End Function

        ''' <summary>
        ''' Gets the name of the containing module if this resource is part of a module.
        ''' </summary>
        ''' <returns></returns>
        Public Function GetModuleNameToDisplay() As String
            ' Falls back to an empty string when the resource belongs to no module.
            Dim moduleResource = Me.GetModuleResource()
            If moduleResource IsNot Nothing Then
                Return moduleResource.Name
            End If
            Return String.Empty
        End Function

        ''' <summary>
        ''' Gets the module number
        ''' </summary>
        ''' <returns></returns>
        Public Function GetModuleNumber() As Integer
            Dim moduleResource = Me.GetModuleResource()
            If moduleResource IsNot Nothing Then
                ' Turns the module's zero-based index into a one-based number, e.g. index 2 gives
                ' 3. A result of 0 means there is no module. The XML writer stores this number.
                Return moduleResource.Index + 1
            End If
            Return 0
        End Function

        ''' <summary>
        ''' Gets the default Name to display. In the case of an SmartSenseObjectResource, this method will return the module name + InputType string.
        ''' </summary>
        ''' <returns></returns>
        Public Overrides Function GetDefaultNameToDisplay() As String
            ' Without a module the base name is used. Otherwise the result is the module name, a
            ' space, and the description attribute text of the current InputType.
            Dim moduleResource = Me.GetModuleResource()
            If moduleResource Is Nothing Then
                Return MyBase.GetDefaultNameToDisplay()
            Else
                Return moduleResource.Name & " " & Braretix.Shared.Tools.EnumTools.GetEnumMemberDescription(GetType(SmartSenseInputType), Me.InputType.Value)
            End If
        End Function

        Private Function GetFormatAsString() As String
            ' Reads the format through the IPresentValueHolder interface and renders it with the
            ' current Project. A missing format gives an empty string.
            Dim format As PortFormat = CType(Me, Configuration.Common.IPresentValueHolder).GetFormat()
            If format IsNot Nothing Then
                Return format.ToString(Project)
            End If

            Return String.Empty
        End Function

        ''' <summary>
        ''' Returns a fixed offset through the trend log id interface; the value does not depend on
        ''' the instance.
        ''' </summary>
        Private Function GetResourceTrendLogOffset() As Integer Implements ICustomTrendLogIdProvider.GetResourceTrendLogOffset
            Return 1000000
        End Function

#End Region

    End Class

    ''' <summary>
    ''' helper class to convert InputType enum to SmartSenseInternalValues enum
    ''' </summary>
    Public NotInheritable Class SmartSenseInputTypeHelper

        ''' <summary>
        ''' a private constructor to prevent helper class instanciation
        ''' </summary>
        Private Sub New()

        End Sub

        ''' <summary>
        ''' gets the <see cref="SmartSenseInternalValues"/> index enum value from provided <see cref="SmartSenseInputType"/> enum value. it uses <see cref="AssociatedSmartSenseInternalValueAttribute"/> on every SmartSenseInputType member
        ''' </summary>
        ''' <param name="inputType">the input type to handle</param>
        ''' <param name="internalValueIndex">the associated internal value index</param>
        ''' <returns>true if index was successfully computed, false if not</returns>
        Public Shared Function TryGetSmartSenseInternalValueFromInputType(ByVal inputType As SmartSenseInputType, ByRef internalValueIndex As SmartSenseInternalValues) As Boolean
            ' Maps an enum value to its member name and field, then reads the attribute from that
            ' field. When no attribute is found, the method returns False and leaves
            ' internalValueIndex unchanged.
            Dim t = GetType(SmartSenseInputType)
            Dim value = [Enum].GetName(t, CInt(inputType))
            Dim member = t.GetField(value)

            If member IsNot Nothing AndAlso member.IsDefined(GetType(AssociatedSmartSenseInternalValueAttribute), False) Then
                ' Only the first attribute is used if a member carries more than one.
                Dim attribute = CType(member.GetCustomAttributes(GetType(AssociatedSmartSenseInternalValueAttribute), False).FirstOrDefault(), AssociatedSmartSenseInternalValueAttribute)
                internalValueIndex = attribute.InternalValueIndex
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' gets the <see cref="SmartSenseInputType"/> by iterating over every <see cref="SmartSenseInputType"/> member values until we found the provided <see cref="SmartSenseInternalValues"/>
        ''' </summary>
        ''' <param name="internalValueIndex">the internal value index to handle</param>
        ''' <param name="inputType">the found input type</param>
        ''' <returns>true if input type was successfully computed, false if not</returns>
        ''' <summary>
        ''' gets the <see cref="SmartSenseInputType"/> values a model type declares through its <see cref="SupportedSmartSenseInputTypeAttribute"/> attributes
        ''' </summary>
        Public Shared Function GetSupportedSmartSenseInputTypes(ByVal modelType As SmartSenseModelType) As List(Of SmartSenseInputType)
            ' Looks up the model type's enum field by name and gathers every
            ' SupportedSmartSenseInputTypeAttribute on it, so a model can list several input
            ' types. A field that is not found yields an empty list.
            Dim member = GetType(SmartSenseModelType).GetField([Enum].GetName(GetType(SmartSenseModelType), modelType))
            If member Is Nothing Then Return New List(Of SmartSenseInputType)

            Return member.GetCustomAttributes(GetType(SupportedSmartSenseInputTypeAttribute), False).Cast(Of SupportedSmartSenseInputTypeAttribute)().Select(Function(a) a.InputType).ToList()
        End Function

        Public Shared Function TryGetSmartSenseInputTypeFromInternalValue(ByVal internalValueIndex As SmartSenseInternalValues, ByRef inputType As SmartSenseInputType) As Boolean
            ' Linear search over all input types using the forward mapping. The first type whose
            ' index matches wins; when nothing matches, the method returns False and leaves
            ' inputType unchanged.
            For Each value In [Enum].GetValues(GetType(SmartSenseInputType)).Cast(Of SmartSenseInputType)()
                Dim index As SmartSenseInternalValues

                If SmartSenseInputTypeHelper.TryGetSmartSenseInternalValueFromInputType(value, index) AndAlso index = internalValueIndex Then
                    inputType = value
                    Return True
                End If
            Next

            Return False
        End Function
    End Class

    ''' <summary>
    ''' IP Resource Xml Reader
    ''' </summary>
    Public Class SmartSenseObjectResourceXmlReader

        Inherits BacnetIPObjectResourceXmlReader

        ''' <summary>
        ''' Gets or sets the resource to read.
        ''' </summary>
        Public Overloads Property ObjectToRead As SmartSenseObjectResource
            Get
                ' Narrows the base reader's object. DirectCast throws if the base holds an object
                ' of another type.
                Return DirectCast(MyBase.ObjectToRead, SmartSenseObjectResource)
            End Get
            Set(ByVal value As SmartSenseObjectResource)
                MyBase.ObjectToRead = value
            End Set
        End Property

        ''' <summary>
        ''' Check to see if this reader can read an object of the type passed in parameter.
        ''' </summary>
        ''' <param name="objectType"></param>
        Public Overrides Function CanRead(ByVal objectType As Type) As Boolean
            ' Also accepts types derived from SmartSenseObjectResource, because IsAssignableFrom
            ' is used instead of an exact type match.
            Return GetType(SmartSenseObjectResource).IsAssignableFrom(objectType)
        End Function
    End Class

    ''' <summary>
    ''' BLE Room Device Object Resource Xml Writer
    ''' </summary>
    Public Class SmartSenseObjectResourceXmlWriter

        Inherits BacnetIPObjectResourceXmlWriter

        ''' <summary>
        ''' Gets or sets the resource to write.
        ''' </summary>
        Public Overloads Property ObjectToWrite As SmartSenseObjectResource
            Get
                ' Narrows the base writer's object. DirectCast throws if the base holds an object
                ' of another type.
                Return DirectCast(MyBase.ObjectToWrite, SmartSenseObjectResource)
            End Get
            Set(ByVal value As SmartSenseObjectResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        ''' <summary>
        ''' Check to see if this writer can write an object of the type passed in parameter.
        ''' </summary>
        ''' <param name="objectType"></param>
        Public Overrides Function CanWrite(ByVal objectType As Type) As Boolean
            ' Also accepts types derived from SmartSenseObjectResource, because IsAssignableFrom
            ' is used instead of an exact type match.
            Return GetType(SmartSenseObjectResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' Before the properties are written, COV increment and units are marked XML-visible only
        ''' for AnalogInput objects. A Motion input therefore has neither element in its XML.
        ''' </summary>
        Protected Overrides Sub BeginWriteToXmlNode(rootNode As XmlNode)
            MyBase.BeginWriteToXmlNode(rootNode)
            Me.ObjectToWrite.CovIncrement.AddAttribute(New XmlVisibleAttribute(Me.ObjectToWrite.ObjectType = Braretix.Network.Data.Bacnet.ObjectType.AnalogInput))
            Me.ObjectToWrite.ObjectUnit.AddAttribute(New XmlVisibleAttribute(Me.ObjectToWrite.ObjectType = Braretix.Network.Data.Bacnet.ObjectType.AnalogInput))
        End Sub

        Protected Overrides Sub WriteVirtualPropertiesToXmlNode(node As XmlNode)
            MyBase.WriteVirtualPropertiesToXmlNode(node)
            ' The module number is added after the base virtual properties; it is computed, not a
            ' stored property.
            Me.WriteModuleNumberToXmlNode(node)
        End Sub

        Private Sub WriteModuleNumberToXmlNode(node As XmlNode)
            ' Creates or reaches the element at the path Configuration\ModuleNumber under the node
            ' and writes the one-based module number, or 0 when the resource has no module.
            Dim n As XmlNode = XmlTools.CreateXmlElementFromPath(node, "Configuration\ModuleNumber", 3)
            n.InnerText = CStr(Me.ObjectToWrite.GetModuleNumber())
        End Sub
    End Class

End Namespace
