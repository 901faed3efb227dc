' Models one sensor input of an IP SmartVue module as a BACnet input object, keeping every setting
' in the inherited named property bag that InitializeProperties fills and the typed accessors read
' back. The InputType value drives the rest: it picks binary or analog object type, the matching
' alarm kind and the engineering unit. A unit change may rebuild the resource format and always
' pushes the unit into the default value, COV increment and analog alarm limits. A format change
' writes back into the unit. The m_ManualChange flag stops those two paths from feeding each other
' while one of them runs. A second small class builds the string properties and the scene and
' register parameters for IP SmartVue compilation output.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.Serialization

Imports Braretix.Gpl.Model.Configuration.Base
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.CoreObjects.Configuration
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools

Namespace Configuration.IP
    ''' <summary>
    ''' The attributes bind this resource to its XML reader and writer, its IP SmartVue module block
    ''' and the configuration name "BacnetSmartVueObject" used for it.
    ''' </summary>
    <Serializable()>
    <Description("ComSensor Object")>
    <IncludeInStatistics(True, True)>
    <DefaultResourceMode(ResourceMode.CanBoth)>
    <ResourceConfigurationInfo("BacnetSmartVueObject")>
    <ResourceBlockInfo(GetType(Shapes.Blocks.IP.IPSmartVueModule))>
    <ObjectXmlReader(GetType(BacnetIPSmartVueObjectResourceXmlReader))>
    <ObjectXmlWriter(GetType(BacnetIPSmartVueObjectResourceXmlWriter))>
    Public Class BacnetIPSmartVueObjectResource
        Inherits BacnetIPObjectResource
        Implements ICovSubscribableObject
        Implements IBacnetIPAlarmProvider

#Region " Fields "

        ' Flags used for synchronizing AI/AV Unit with Measurement System Change.
        <NonSerialized>
        Private m_ManualChange As Boolean

#End Region ' Fields

#Region " ICovSubscribableObject "

        ''' <summary>
        ''' Checks Contains before indexing, so this interface view returns Nothing instead of
        ''' failing when the bag has no "CovMinSendTime" entry; the public CovMinSendTime accessor
        ''' indexes directly.
        ''' </summary>
        Private ReadOnly Property ICovSubscribableObject_CovMinSendTime As ObjectProperty Implements ICovSubscribableObject.CovMinSendTime
            Get
                If Properties.Contains("CovMinSendTime") Then
                    Return Properties("CovMinSendTime")
                End If
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Same guarded lookup as above, for the "CovPeriod" key that the public CovPeriod property
        ''' also reads.
        ''' </summary>
        Private ReadOnly Property ICovSubscribableObject_CovPeriod As ObjectProperty Implements ICovSubscribableObject.CovPeriod
            Get
                If Properties.Contains("CovPeriod") Then
                    Return Properties("CovPeriod")
                End If
                Return Nothing
            End Get
        End Property


#End Region ' ICovSubscribableObject

#Region " IBacnetIPSmartVueObjectResource "

        ''' <summary>
        ''' Hidden from the property grid, but this value decides ObjectType, the alarm class, the
        ''' unit and whether COV increment and units are operational.
        ''' </summary>
        <Browsable(False)>
        <DefaultValue(SmartVueInputType.SpaceTemp)>
        <ValueRepresentation(ValueRepresentation.Strict)>
        Public ReadOnly Property InputType As GenericProperty(Of SmartVueInputType)
            Get
                Return Properties("InputType")
            End Get
        End Property

        <Category("BACnet Properties")>
        <DisplayName("Broadcast mode")>
        <DefaultValue(BacnetIPNetworkValueBroadcastMode.Network)>
        <ValueRepresentation(ValueRepresentation.Strict)>
        <ResourceDrivenUserTrigger(True)>
        Public ReadOnly Property BroadcastMode As GenericProperty(Of BacnetIPNetworkValueBroadcastMode)
            Get
                Return Properties("BroadcastMode")
            End Get
        End Property

        ''' <summary>
        ''' Kept in seconds: InitializeProperties creates it with the Seconds unit and then freezes
        ''' its units.
        ''' </summary>
        <Category("BACnet Properties")>
        <DisplayName("COV min send time")>
        <DefaultValue(5)>
        Public Overridable ReadOnly Property CovMinSendTime As PropertyWithUnits(Of Integer)
            Get
                Return Properties("CovMinSendTime")
            End Get
        End Property

        ''' <summary>
        ''' The bag key is "CovPeriod" while the XML element is "CovMaxSendTime" and the label is
        ''' "max send time"; all three must stay in step when renaming.
        ''' </summary>
        <Category("BACnet Properties")>
        <DisplayName("COV max send time")>
        <XmlElementName("CovMaxSendTime")>
        <DefaultValue(300)>
        Public Overridable ReadOnly Property CovPeriod As PropertyWithUnits(Of Integer)
            Get
                Return Properties("CovPeriod")
            End Get
        End Property

        ''' <summary>
        ''' Excluded from XML, but still listed in reports at position 25.
        ''' </summary>
        <Category("General")>
        <DisplayName("Controller specific")>
        <XmlVisible(False)>
        <DefaultValue(False)>
        <Reportable(True, 25, "Controller Specific")>
        Public ReadOnly Property ControllerSpecific As GenericProperty(Of Boolean)
            Get
                Return Properties("ControllerSpecific")
            End Get
        End Property


        ''' <summary>
        ''' Gets the object types on which programming could be done
        ''' </summary>
        Protected Overrides ReadOnly Property ConfigurableObjectTypes As ObjectType()
            Get
                ' Both input kinds are listed because the actual ObjectType switches between them
                ' with InputType.
                Return {ObjectType.BinaryInput, ObjectType.AnalogInput}
            End Get
        End Property


        ''' <summary>
        ''' Gets the bacnet ip object type representing the smartvue input unit.
        ''' </summary>
        Public Overrides ReadOnly Property ObjectType As ObjectType
            Get
                ' Motion is the only binary input; SpaceTemp, Humidity, CO2 and any other value
                ' fall through to AnalogInput.
                Select Case InputType.Value
                    Case SmartVueInputType.Motion
                        Return ObjectType.BinaryInput
                End Select
                Return ObjectType.AnalogInput
            End Get
        End Property

        ''' <summary>
        ''' Stored under the key "ObjectUnit" but written to XML as "Units"; NoUnits means no unit,
        ''' and GetObjectUnit turns it into Nothing.
        ''' </summary>
        <Category("BACnet Properties")>
        <DisplayName("Units")>
        <XmlElementName("Units")>
        <ValueRepresentation(ValueRepresentation.Strict)>
        <DefaultValue(EngineeringUnits.NoUnits)>
        Public ReadOnly Property ObjectUnit As GenericProperty(Of EngineeringUnits)
            Get
                Return Properties("ObjectUnit")
            End Get
        End Property

        ''' <summary>
        ''' Its base unit follows ObjectUnit through UpdateDefaultValueUnitAndRange, and it is
        ''' marked not operational for Motion inputs.
        ''' </summary>
        <Category("BACnet Properties")>
        <DisplayName("COV increment")>
        <DefaultValue(1)>
        Public ReadOnly Property CovIncrement As PropertyWithUnits(Of Single)
            Get
                Return Properties("CovIncrement")
            End Get
        End Property

        ''' <summary>
        ''' Written to XML as "RelinquishDefault"; for Motion inputs its choices come from
        ''' OnQueryDefaultValueMembers.
        ''' </summary>
        <Browsable(False)>
        <XmlVisible(False)>
        <Category("BACnet Properties")>
        <DisplayName("Default value")>
        <XmlElementName("RelinquishDefault")> ' BootUp Value.
        <DefaultValue(0)>
        Public ReadOnly Property DefaultValue As PropertyWithUnits(Of Single)
            Get
                Return Properties("DefaultValue")
            End Get
        End Property

        ''' <summary>
        ''' Stored under the bag key "Alarm" and merged into the parent in the grid. Its value is
        ''' replaced with an analog or binary alarm as InputType changes.
        ''' </summary>
        <Category("Alarm")>
        <MergeInParent(True)>
        <XmlElementName("")>
        Public ReadOnly Property AlarmProperty As GenericProperty(Of BacnetIPAlarm) Implements IBacnetIPAlarmProvider.AlarmProperty
            Get
                Return Properties("Alarm")
            End Get
        End Property

        ''' <summary>
        ''' False when no alarm object is set, so callers need not check for Nothing first.
        ''' </summary>
        Public ReadOnly Property AlarmEnabled As Boolean Implements IBacnetIPAlarmProvider.AlarmEnabled
            Get
                Return AlarmProperty.Value IsNot Nothing AndAlso AlarmProperty.Value.Enabled.Value
            End Get
        End Property

        ''' <summary>
        ''' Not serialized and read-only here; it exists for reports, at position 20, and network
        ''' access.
        ''' </summary>
        <Browsable(False)>
        <SerializableProperty(False)>
        <XmlVisible(False)>
        <Reportable(True, 20, "Present Value")>
        <NetworkAccess()>
        <ReadOnlyProperty(True)>
        Public ReadOnly Property ReportablePresentValue As GenericProperty(Of String)
            Get
                Return Properties("ReportablePresentValue")
            End Get
        End Property

        ''' <summary>
        ''' Computed on each read by GetFormatAsString rather than stored.
        ''' </summary>
        <Browsable(False)>
        <SerializableProperty(False)>
        <XmlVisible(False)>
        <Reportable(True, 10, "Format")>
        Public ReadOnly Property ReportableFormat As CustomGenericProperty(Of String)
            Get
                Return Properties("ReportableFormat")
            End Get
        End Property

        ''' <summary>
        ''' Filled by the lambda in InitializeProperties, which yields Nothing while trend logging
        ''' is disabled.
        ''' </summary>
        <Browsable(False)>
        <SerializableProperty(False)>
        <XmlVisible(False)>
        <Reportable(True, 50, "")>
        Public ReadOnly Property ReportableTrendLogImage As CustomGenericProperty(Of Image)
            Get
                Return Properties("ReportableTrendLogImage")
            End Get
        End Property

        ''' <summary>
        ''' Filled by the lambda in InitializeProperties, which yields Nothing while AlarmEnabled is
        ''' false.
        ''' </summary>
        <Browsable(False)>
        <SerializableProperty(False)>
        <XmlVisible(False)>
        <Reportable(True, 40, "")>
        Public ReadOnly Property ReportableAlarmImage As CustomGenericProperty(Of Image)
            Get
                Return Properties("ReportableAlarmImage")
            End Get
        End Property



#End Region ' IBacnetIPSmartVueObjectResource

#Region " Object Properties "

        Public Overrides ReadOnly Property SummarizedObjectIdentification As String
            Get
                ' Index is zero-based, so index 0 gives "CSI1" and index 4 gives "CSI5".
                Return $"CSI{Index + 1}"
            End Get
        End Property

#End Region ' Object Properties

#Region " Construction "

        ''' <summary>
        ''' index is zero-based, as SummarizedObjectIdentification and GetModuleNumber add one for
        ''' display.
        ''' </summary>
        Public Sub New(index As Integer)
            MyBase.New(index)
        End Sub

        ''' <summary>
        ''' Deserialization constructor for this Serializable class; m_ManualChange is NonSerialized
        ''' and comes back False.
        ''' </summary>
        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region ' Construction

#Region " Methods "

        ''' <summary>
        ''' Initializes the Properties of the current Object.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()

            ' The base properties must exist first, since Tags is moved later in this method
            ' relative to the alarm entry.
            MyBase.InitializeProperties()
            ' BACnet stuff
            Properties.Add(New GenericProperty(Of SmartVueInputType)(Me, "InputType"))
            ' Broadcast mode is flagged as a resource-driven user trigger on its accessor.
            Properties.Add(New GenericProperty(Of BacnetIPNetworkValueBroadcastMode)(Me, "BroadcastMode"))

            ' Both COV timing values use seconds, for example 5 s minimum and 300 s maximum by
            ' default.
            Properties.Add(New PropertyWithUnits(Of Integer)(Me, "CovMinSendTime", UnitsManager.GetUnit(EngineeringUnits.Seconds)))
            Properties.Add(New PropertyWithUnits(Of Integer)(Me, "CovPeriod", UnitsManager.GetUnit(EngineeringUnits.Seconds)))
            ' Created without a unit; UpdateDefaultValueUnitAndRange later sets its base unit from
            ' ObjectUnit.
            Properties.Add(New PropertyWithUnits(Of Single)(Me, "CovIncrement"))

            Properties.Add(New GenericProperty(Of EngineeringUnits)(Me, "ObjectUnit"))
            ' Also unitless at creation and given ObjectUnit's unit by
            ' UpdateDefaultValueUnitAndRange.
            Properties.Add(New PropertyWithUnits(Of Single)(Me, "DefaultValue"))

            ' Alarm stuff
            Properties.Add(New GenericProperty(Of BacnetIPAlarm)(Me, "Alarm", New BacnetIPAnalogAlarm()))

            ' Reportable
            Properties.Add(New GenericProperty(Of String)(Me, "ReportablePresentValue"))
            ' GetFormatAsString runs whenever the report value is read, so it reflects the current
            ' format.
            Properties.Add(New CustomGenericProperty(Of String)(Me, "ReportableFormat", AddressOf GetFormatAsString))
            ' Returning Nothing while trend logging is off keeps the trend image out of reports.
            Properties.Add(New CustomGenericProperty(Of Image)(Me, "ReportableTrendLogImage", Function() As Image
                                                                                                  If Not TrendLogEnabled Then
                                                                                                      Return Nothing
                                                                                                  End If
                                                                                                  Return TrendLogImage
                                                                                              End Function))

            ' Same pattern for the alarm image, keyed on AlarmEnabled.
            Properties.Add(New CustomGenericProperty(Of Image)(Me, "ReportableAlarmImage", Function() As Image
                                                                                               If Not AlarmEnabled Then
                                                                                                   Return Nothing
                                                                                               End If
                                                                                               Return AlarmImage
                                                                                           End Function))


            ' Move the tags next to the alarm stuff.
            Properties.MoveItemToIndex(Tags, Properties.IndexOf(AlarmProperty) - 1)

            ' Note: AlarmProperty has to be initialized here because Alarm class requires resource property and they
            ' must be set, and initialized in the same place.
            AlarmProperty.Value.SetResource(Me)
            ' Freezing the units stops users from switching these four values to other units; the
            ' base units can still be changed through SetBaseUnits.
            CovPeriod.FreezeUnits = True
            CovMinSendTime.FreezeUnits = True
            DefaultValue.FreezeUnits = True
            CovIncrement.FreezeUnits = True

            ' Instantiates properties used by trendlog for the Smartvue.
            InitializeTrendingProperties()


        End Sub

        ''' <summary>
        ''' Runs the base setup first, then fills in a unit only if none has been chosen yet.
        ''' </summary>
        Protected Overrides Sub InternalSetupResource()

            MyBase.InternalSetupResource()

            ' A unit that was already set or loaded is never overwritten here.
            If (Me.ObjectUnit.Value = EngineeringUnits.NoUnits) Then
                ' For consistence sake, set the units according to
                ' the project unit system.
                If Me.InputType.Value = SmartVueInputType.SpaceTemp OrElse Me.InputType.Value = SmartVueInputType.CO2 Then
                    ' CO2 gives parts per million. For temperature, Metric gives Celsius; any other system gives Fahrenheit.
                    Dim defaultUnit As EngineeringUnits = If(Me.InputType.Value = SmartVueInputType.CO2, EngineeringUnits.PartsPerMillion, If(Me.Project.MeasurementSystem = MeasurementSystem.Metric, EngineeringUnits.DegreesCelsius, EngineeringUnits.DegreesFahrenheit))
                    ' Example: a CO2 input gets PartsPerMillion, and a SpaceTemp input in a Metric
                    ' project gets DegreesCelsius. Humidity and Motion inputs keep NoUnits at this
                    ' point.
                    Me.ObjectUnit.Value = defaultUnit
                    ' Saves the value so it stays as the property's stored value.
                    Me.ObjectUnit.Save()
                End If
            End If

        End Sub

        ''' <summary>
        ''' Lets OnResourcePropertyChanged skip events raised while m_ManualChange is set, and
        ''' events whose old and new values are equal. Object.Equals counts two Nothing values as
        ''' equal.
        ''' </summary>
        Protected Function ShouldHandleChange(e As PropertyValueChangedEventArgs) As Boolean

            If m_ManualChange Then
                Return False
            End If

            If Object.Equals(e.RootEvent.OldValue, e.RootEvent.NewValue) Then
                Return False
            End If

            Return True

        End Function

        ''' <summary>
        ''' Mirrors a newly chosen engineering-units format back into ObjectUnit, the reverse of the
        ''' ObjectUnit branch in OnResourcePropertyChanged.
        ''' </summary>
        Protected Overrides Sub OnPropertyChanged(e As PropertyChangedEventArgs)

            MyBase.OnPropertyChanged(e)

            ' The flag check stops a format change caused from inside this block from being
            ' handled a second time.
            If e.PropertyName = "ResourceFormat" AndAlso Not m_ManualChange Then

                ' While the flag is True, ShouldHandleChange returns False, so the ObjectUnit
                ' write below cannot trigger the ObjectUnit branch that rebuilds ResourceFormat.
                m_ManualChange = True

                Try

                    ' Other formats, such as the BooleanFormat set for Motion, leave ObjectUnit
                    ' untouched.
                    If TypeOf e.NewValue Is EngineeringUnitsFormat Then
                        Dim format As EngineeringUnitsFormat = DirectCast(e.NewValue, EngineeringUnitsFormat)
                        ' Only unit ids up to 255 are copied into ObjectUnit; a format with a
                        ' larger id leaves the unit as it was.
                        If format.Units.Id <= 255 Then
                            ObjectUnit.Value = format.Units.Id
                            ObjectUnit.Save()
                            ' Called directly because the ObjectUnit change handling is suppressed
                            ' while the flag is set.
                            UpdateConfigurationUnitsAndRanges()
                        End If
                    End If

                Finally

                    ' The Finally block clears the flag even if the update throws, so later
                    ' changes are still handled.
                    m_ManualChange = False

                End Try

            End If

        End Sub

        ''' <summary>
        ''' The alarm ownership step comes before the ShouldHandleChange filter, so it also runs
        ''' while m_ManualChange is set.
        ''' </summary>
        Protected Overrides Sub OnResourcePropertyChanged(e As ResourcePropertyChangedEventArgs)

            MyBase.OnResourcePropertyChanged(e)

            ' Detaches the replaced alarm from this resource and attaches the new one, so only the
            ' current alarm points back here.
            If e.RootEvent.Property Is AlarmProperty Then
                If Not Object.Equals(e.RootEvent.OldValue, e.RootEvent.NewValue) Then
                    If e.RootEvent.OldValue IsNot Nothing Then
                        DirectCast(e.RootEvent.OldValue, BacnetIPAlarm).SetResource(Nothing)
                    End If
                    If e.RootEvent.NewValue IsNot Nothing Then
                        DirectCast(e.RootEvent.NewValue, BacnetIPAlarm).SetResource(Me)
                    End If
                End If
            End If

            ' Everything below is skipped for no-op changes and for changes made inside
            ' OnPropertyChanged's guarded block.
            If Not ShouldHandleChange(e) Then
                Return
            End If

            Select Case True
                ' An InputType change resets the alarm kind, the unit, the default value editor
                ' and which properties are operational.
                Case e.RootEvent.Property Is InputType
                    ' Analog input types need an analog alarm before their unit is set.
                    If InputType.Value <> SmartVueInputType.Motion AndAlso TypeOf AlarmProperty.Value Is BacnetIPBInaryAlarm Then
                        ' Swapped before any unit sync, because UpdateAlarmUnitAndRange casts the
                        ' alarm to BacnetIPAnalogAlarm.
                        AlarmProperty.Value = New BacnetIPAnalogAlarm()
                    End If
                    ' Synchronize the AI/AV Unit/Range according to the measurement system.
                    Select Case InputType.Value
                        Case SmartVueInputType.SpaceTemp
                            ' Without a project the measurement system is unknown, so the unit is
                            ' left as it was.
                            If Project IsNot Nothing Then
                                ObjectUnit.Value = If(Project.MeasurementSystem = MeasurementSystem.Metric, EngineeringUnits.DegreesCelsius, EngineeringUnits.DegreesFahrenheit)
                            End If
                            ' Drops the binary state list that Motion added, so DefaultValue is
                            ' edited as a plain number again.
                            DefaultValue.RemoveAttribute(Of CustomEnumProviderAttribute)()
                        Case SmartVueInputType.Humidity
                            ObjectUnit.Value = EngineeringUnits.PercentRelativeHumidity
                            DefaultValue.RemoveAttribute(Of CustomEnumProviderAttribute)()
                        Case SmartVueInputType.CO2
                            ObjectUnit.Value = EngineeringUnits.PartsPerMillion
                            DefaultValue.RemoveAttribute(Of CustomEnumProviderAttribute)()
                        Case SmartVueInputType.Motion
                            ObjectUnit.Value = EngineeringUnits.NoUnits
                            ' Motion's default value is chosen from the binary states listed by
                            ' OnQueryDefaultValueMembers, which is found by its name.
                            DefaultValue.AddAttribute(New CustomEnumProviderAttribute(NameOf(OnQueryDefaultValueMembers), False, True))
                            ' Set before the alarm swap so OnQueryDefaultValueMembers reads its
                            ' binary states from this format.
                            Me.ResourceFormat = New BooleanFormat()
                            If Not TypeOf AlarmProperty.Value Is BacnetIPBInaryAlarm Then
                                AlarmProperty.Value = New BacnetIPBInaryAlarm()
                            End If
                    End Select

                    ' For Motion, COV increment and units are marked not operational; for other
                    ' types they are marked operational again.
                    CovIncrement.AddAttribute(New OperationalAttribute(Me.InputType.Value <> SmartVueInputType.Motion))
                    ObjectUnit.AddAttribute(New OperationalAttribute(Me.InputType.Value <> SmartVueInputType.Motion))

                ' A unit change updates the format, when ShouldAutoUpdateProperties allows it, and
                ' always updates the dependent units.
                Case e.RootEvent.Property Is ObjectUnit

                    If ShouldAutoUpdateProperties() Then
                        If ObjectUnit.Value = EngineeringUnits.NoUnits Then
                            ' NoUnits clears the format instead of building one for a missing
                            ' unit.
                            Me.ResourceFormat = Nothing
                        Else
                            Me.ResourceFormat = New EngineeringUnitsFormat(UnitsManager.GetUnit(ObjectUnit.Value))
                        End If
                    End If

                    ' This call casts the alarm to BacnetIPAnalogAlarm, so it relies on the alarm
                    ' being analog here.
                    UpdateConfigurationUnitsAndRanges()
            End Select

        End Sub

        ''' <summary>
        ''' Returns Nothing for NoUnits, so SetBaseUnits receives no unit instead of a lookup for
        ''' NoUnits.
        ''' </summary>
        Private Function GetObjectUnit() As Unit

            Dim unit As Unit = Nothing
            If ObjectUnit.Value <> EngineeringUnits.NoUnits Then
                unit = UnitsManager.GetUnit(ObjectUnit.Value)
            End If
            Return unit

        End Function

        ''' <summary>
        ''' Applies ObjectUnit first to the default value and COV increment, then to the alarm
        ''' limits.
        ''' </summary>
        Private Sub UpdateConfigurationUnitsAndRanges()
            UpdateDefaultValueUnitAndRange()
            UpdateAlarmUnitAndRange()
        End Sub

        Private Sub UpdateDefaultValueUnitAndRange()
            DefaultValue.SetBaseUnits(GetObjectUnit)
            CovIncrement.SetBaseUnits(GetObjectUnit)
        End Sub

        Private Sub UpdateAlarmUnitAndRange()
            ' Needs the alarm value to be a BacnetIPAnalogAlarm; a binary alarm or Nothing makes
            ' DirectCast or the member access throw.
            DirectCast(AlarmProperty.Value, BacnetIPAnalogAlarm).HighLimit.SetBaseUnits(GetObjectUnit)
            DirectCast(AlarmProperty.Value, BacnetIPAnalogAlarm).LowLimit.SetBaseUnits(GetObjectUnit)
            DirectCast(AlarmProperty.Value, BacnetIPAnalogAlarm).DeadBand.SetBaseUnits(GetObjectUnit)
        End Sub

        ''' <summary>
        ''' Only SpaceTemp follows the project system; the units for humidity, CO2 and motion do not
        ''' depend on it.
        ''' </summary>
        Public Overrides Sub ChangeMeasurementSystem(ByVal newSystem As MeasurementSystem)

            MyBase.ChangeMeasurementSystem(newSystem)
            Select Case Me.InputType.Value
                Case SmartVueInputType.SpaceTemp
                    ' IIf evaluates both arguments and returns Object, hence the CInt; for
                    ' example, Metric gives DegreesCelsius and any other system gives
                    ' DegreesFahrenheit.
                    Dim nextUnit As EngineeringUnits = CInt(IIf(newSystem = MeasurementSystem.Metric, EngineeringUnits.DegreesCelsius, EngineeringUnits.DegreesFahrenheit))
                    Me.ObjectUnit.Value = nextUnit
                    Me.ObjectUnit.Save()
            End Select

        End Sub

        ''' <summary>
        ''' Keys run from 0 in the order the format's binary states are returned; two states give
        ''' members 0.0 and 1.0.
        ''' </summary>
        Protected Function OnQueryDefaultValueMembers(prop As ObjectProperty) As List(Of PropertyEnumMember)
            Dim enumList As New List(Of PropertyEnumMember)
            Dim current As Integer = 0
            ' Generates pair of indexes and item of a smartvue input type.
            ' Index are key and are automatically calculated with a increment of 1 since the first enum begins with 0.
            For Each member As String In EnumStatesHelper.GetBinaryStatesFromFormat(ResourceFormat, Project)
                enumList.Add(New PropertyEnumMember(CDbl(current), member))
                current += 1
            Next
            Return enumList

        End Function

        ' get IPSmartVueModuleResource
        Public Function GetModuleResource() As IPSmartVueModuleResource

            ' Takes the first relationship where this object is the target and the source is a
            ' SmartVue module; there may be none.
            Dim relation As ResourceRelationship = Me.GetRelationsAsTarget(GetType(IPSmartVueModuleResource)).FirstOrDefault
            ' The null-conditional operator gives Nothing when there is no relationship, and
            ' DirectCast passes Nothing through.
            Return DirectCast(relation?.FromResource, IPSmartVueModuleResource)
        End Function

        ' get module name
        Public Function GetModuleNameToDisplay() As String
            Dim module_ As IPSmartVueModuleResource = Me.GetModuleResource()
            If module_ Is Nothing Then
                ' An unattached input has no module name, so an empty string is returned.
                Return String.Empty
            End If
            Return DirectCast(module_, ResourceUsageInfo).Name
        End Function

        ' get module object number
        Public Function GetModuleNumber() As Integer
            Dim module_ As IPSmartVueModuleResource = Me.GetModuleResource()
            If module_ Is Nothing Then
                ' 0 means no module; attached modules are numbered from 1.
                Return 0
            End If
            ' Converts the zero-based module index to one-based, so index 2 gives module 3.
            Return DirectCast(module_, ResourceUsageInfo).Index + 1
        End Function

        Public Overrides Function GetDefaultNameToDisplay() As String
            Dim module_ As IPSmartVueModuleResource = Me.GetModuleResource()
            If module_ Is Nothing Then
                ' Falls back to the base naming when the input is not attached to a module.
                Return MyBase.GetDefaultNameToDisplay()
            End If
            ' Joins the module name, a space and the input type's description, such as the
            ' module's name followed by the SpaceTemp description.
            Return DirectCast(module_, ResourceUsageInfo).Name + " " + EnumTools.GetEnumMemberDescription(GetType(SmartVueInputType), InputType.Value)
        End Function

        Private Function GetFormatAsString() As String
            ' Reads the format through the IPresentValueHolder view of this object and uses an
            ' empty string when there is no format.
            Dim format As PortFormat = DirectCast(Me, IPresentValueHolder).GetFormat()
            Return If(format IsNot Nothing, format.ToString(Project), String.Empty)
        End Function


        Public Overrides Sub ChangeResourceIndexValidation(resource As ResourceUsageInfo)
            MyBase.ChangeResourceIndexValidation(resource)
            ' resource must be a BacnetIPSmartVueObjectResource, or the cast throws; an index swap
            ' is refused when the two inputs have different input types.
            If InputType.Value <> DirectCast(resource, BacnetIPSmartVueObjectResource).InputType.Value Then
                Dim inputTypeString = EnumTools.GetEnumMemberDescription(GetType(SmartVueInputType), InputType.Value)
                Throw New Exception($"The Resource '{GetDefaultNameToDisplay()}' is configured for '{inputTypeString}', '{resource.GetDefaultNameToDisplay()}' does not support this configuration.")
            End If
        End Sub


#End Region ' Methods

    End Class

    ''' <summary>
    ''' Compilation output for a GPL object.
    ''' </summary>
    Public Class IPSmartVueCompilationOutput
        Inherits SmartVueCompilationOutput
        ''' <summary>
        ''' Names strings by the current count, so successive calls produce "String#0", "String#1"
        ''' and so on.
        ''' </summary>
        Protected Overrides Function InternalCreateString(str As String) As ObjectProperty
            Return New GenericProperty(Of String)(Me, $"String#{Strings.Count}", str)
        End Function

        Public Overrides Function CreateSceneParameters(name As String) As ISmartVueSceneParameters
            ' The new scene's index is the number of scenes at the time of the call.
            Return New IPSmartVueSceneParameters(name, Scenes.Count)
        End Function

        Public Overrides Function CreateRegisterParameters(name As String) As ISmartVueRegisterParameters
            ' The name argument is not passed on; every call returns fresh default parameters.
            Return New IPSmartVueRegisterParameters()
        End Function

    End Class

End Namespace
