' Models a BACnet IP hardware output as a diagram block with a fixed, named set of input and
' output ports. Its "Index" property binds it to a hardware output resource. The parameterless
' constructor builds the ports and gives several outputs a display format. The serialization
' constructor rebuilds the ports but sets no formats. Whenever the bound resource changes,
' UpdateContent reads its signal type, object type, override support, broadcast mode and trend-log
' setting. From these it decides which ports are program-only and which unit the potentiometer
' output shows.
Imports System.Drawing
Imports System.Runtime.Serialization

Imports Braretix.Shared.Collections
Imports Braretix.Shared.Tools

Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Units

Namespace Shapes.Blocks.IP

    ''' <summary>
    ''' Subclasses can change the alarm ports through the overridable CreateAlarmInputPorts and
    ''' UpdateAlarmInputPortsAvailability, and the resource type through ResourceType.
    ''' </summary>
    <Serializable()>
    <ContextualHelpAttribute(953)>
    <SinglePlatformRequirement("IP.Bacnet")>
    <SinglePlatformRequirement("Template:BacnetHardwareOutput")>
    Public Class BacnetIPHardwareOutput
        Inherits CollapsibleBlock
        Implements ISelfResourceManageable,
                   ILimitedResource,
                   IResourceDrivenContent,
                   IBacnetIPObject

#Region " Construction, Destruction "
        ''' <summary>
        ''' CreatePorts must run first, because the format assignments below reach the ports through
        ''' accessors that look them up by name in the port collections.
        ''' </summary>
        Public Sub New()
            CreatePorts()

            Width = 144
            FaultOutput.Format = New BooleanFormat
            ' The reliability and priority outputs display enumeration members, fetched by string
            ' key from the shared GeneralEnumerationManager; the override switch output below does
            ' the same.
            ReliabilityOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Reliability")
            OutOfServiceOutput.Format = New BooleanFormat
            OverrideSwitchOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Controllers.OverrideSwitch")
            ' The potentiometer output starts in percent. UpdateContent later swaps it to
            ' milliamperes, or back, to match the resource's signal type.
            OverridePotentiometerOutput.Format = New EngineeringUnitsFormat(UnitsManager.GetUnit(EngineeringUnits.Percent))
            InAlarmOutput.Format = New BooleanFormat
            PriorityOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Priority")
            ElapsedActiveTimeOutput.Format = New EngineeringUnitsFormat(UnitsManager.GetUnit(EngineeringUnits.Seconds))
        End Sub

        ''' <summary>
        ''' The base class restores the serialized state and the ports are then recreated. None of
        ''' the formats assigned in the parameterless constructor are set here.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
            CreatePorts()
        End Sub

        ''' <summary>
        ''' The key "Index" is the one IndexProperty reads back. The property is typed by the
        ''' overridable ResourceType, so a subclass that overrides that property changes what this
        ''' property is created with.
        ''' </summary>
        Protected Overrides Sub CreateProperties()
            Properties.Add(New LimitedResourceProperty("Index", ResourceType))
            IndexProperty.AutoAssign = False
        End Sub

        ''' <summary>
        ''' The accessor properties find ports by these exact names, so renaming a port here without
        ''' renaming it there breaks the lookup. "Priority" appears as both an input and an output,
        ''' but in separate collections.
        ''' </summary>
        Private Sub CreatePorts()
            InputPorts.Add(New InputPort(Me, "Input", PortType.[Float], False, 3))
            InputPorts.Add(New InputPort(Me, "Priority", PortType.[Float], False, 1))
            ' Alarm inputs go through an overridable hook. An override that does not add
            ' "AlarmSetpoint" must also override UpdateAlarmInputPortsAvailability, which reaches
            ' that port by name.
            CreateAlarmInputPorts()
            InputPorts.Add(New InputPort(Me, "Feedback", PortType.[Float], False, 4))
            InputPorts.Add(New InputPort(Me, "TriggerBroadcast", PortType.[Float], False, 5))
            InputPorts.Add(New InputPort(Me, "TriggerTrendLog", PortType.[Float], False, 6))
            InputPorts.Add(New InputPort(Me, "ResetElapsedActiveTime", PortType.[Float], False, 7))
            InputPorts.Add(New InputPort(Me, "ResetChangeOfStateCount", PortType.[Float], False, 8))
            InputPorts.Add(New InputPort(Me, "AlarmInhibit", PortType.[Float], False, 9))

            OutputPorts.Add(New OutputPort(Me, "Output", PortType.[Float]))
            OutputPorts.Add(New OutputPort(Me, "Number", PortType.[Float]))
            OutputPorts.Add(New OutputPort(Me, "OutOfService", PortType.[Float]))

            OutputPorts.Add(New OutputPort(Me, "Fault", PortType.[Float]))
            OutputPorts.Add(New OutputPort(Me, "Reliability", PortType.[Float]))
            OutputPorts.Add(New OutputPort(Me, "Priority", PortType.[Float]))
            OutputPorts.Add(New OutputPort(Me, "OverrideSwitch", PortType.[Float]))
            OutputPorts.Add(New OutputPort(Me, "OverridePotentiometer", PortType.[Float]))
            OutputPorts.Add(New OutputPort(Me, "EffectiveOutput", PortType.[Float]))

            OutputPorts.Add(New OutputPort(Me, "InAlarm", PortType.[Float]))
            OutputPorts.Add(New OutputPort(Me, "ElapsedActiveTime", PortType.[Float]))
            OutputPorts.Add(New OutputPort(Me, "ChangeOfStateCount", PortType.[Float]))

            ' An unconnected Priority input defaults to 16.0. That default is also registered
            ' against the Input port through ConditionalLinkedPorts.
            PriorityInput.DefaultValue = New DefaultValueInfo(16.0)
            PriorityInput.DefaultValue.ConditionalLinkedPorts.Add(InputInput)

            ' After the hiding below, only the Input port and the primary Output port are shown by
            ' default; every other port starts hidden.
            PriorityInput.Visible = False
            FeedbackInput.Visible = False

            TriggerBroadcastInput.Visible = False
            TriggerBroadcastInput.SetProgramOnly(True)

            TriggerTrendLogInput.Visible = False
            TriggerTrendLogInput.SetProgramOnly(True)

            ' Feedback starts program-only, and UpdateContent clears that only when the resource's
            ' object type is BinaryOutput.
            FeedbackInput.SetProgramOnly(True)

            ResetElapsedActiveTimeInput.Visible = False
            ResetElapsedActiveTimeInput.SetProgramOnly(True)
            ResetChangeOfStateCountInput.Visible = False
            ResetChangeOfStateCountInput.SetProgramOnly(True)
            AlarmInhibitInput.Visible = False

            OutOutput.SetIsPrimary(True)
            NumberOutput.Visible = False
            OutOfServiceOutput.Visible = False
            FaultOutput.Visible = False
            ReliabilityOutput.Visible = False
            PriorityOutput.Visible = False
            OverrideSwitchOutput.Visible = False
            OverridePotentiometerOutput.Visible = False
            EffectiveOutput.Visible = False
            InAlarmOutput.Visible = False
            ElapsedActiveTimeOutput.Visible = False
            ' The elapsed-time and change-of-state outputs also start program-only. UpdateContent
            ' releases them, and the two matching reset inputs, only for BinaryOutput objects.
            ElapsedActiveTimeOutput.SetProgramOnly(True)
            ChangeOfStateCountOutput.Visible = False
            ChangeOfStateCountOutput.SetProgramOnly(True)
        End Sub

        ''' <summary>
        ''' Adds the AlarmSetpoint input hidden and program-only. UpdateAlarmInputPortsAvailability
        ''' later decides whether it becomes usable.
        ''' </summary>
        Protected Overridable Sub CreateAlarmInputPorts()
            InputPorts.Add(New InputPort(Me, "AlarmSetpoint", PortType.[Float], False, 4))
            AlarmSetpointInput.Visible = False
            AlarmSetpointInput.SetProgramOnly(True)
        End Sub
#End Region

#Region " Overrides "
        ''' <summary>
        ''' Uses the generic "HardwareOutput" block image.
        ''' </summary>
        Protected Overrides Function InternalGetImage() As Image
            Return Shape.GetBlockImage("HardwareOutput")
        End Function

        ''' <summary>
        ''' The copy is built with the parameterless constructor, so it gets freshly created ports
        ''' and formats before CopyShapeProperties copies the shape's settings. A subclass that does
        ''' not override Clone gets back an instance of this class.
        ''' </summary>
        Public Overrides Function Clone() As Shapes.Shape
            Dim TheShape As New BacnetIPHardwareOutput
            CopyShapeProperties(TheShape)

            Return TheShape
        End Function
#End Region

#Region " Properties "
        ''' <summary>
        ''' Checks only for a physical connection on the Priority input. A value supplied by the
        ''' 16.0 default does not count.
        ''' </summary>
        Public Function IsPriorityConnected() As Boolean
            Return PriorityInput.IsConnectedPhysically()
        End Function

        Public Function IsInputConnected() As Boolean
            Return InputInput.IsConnectedPhysically()
        End Function

        ''' <summary>
        ''' Shows the bound resource's own name when the block is in a document and a resource is
        ''' assigned. Otherwise it falls back to the generic display name of the resource type,
        ''' which is fixed here rather than taken from ResourceType.
        ''' </summary>
        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                If Document IsNot Nothing AndAlso IndexProperty.Resource IsNot Nothing Then
                    Return CType(IndexProperty.Resource, BacnetIPHardwareOutputResource).GetDefaultNameToDisplay()
                Else
                    Return ResourceManager.GetResourceDisplayName(GetType(BacnetIPHardwareOutputResource))
                End If
            End Get
        End Property

        ''' <summary>
        ''' CType of an unassigned resource yields Nothing, so a block with no bound resource falls
        ''' back to the base text. Otherwise it shows the description attached to the resource's
        ''' signal type enum member.
        ''' </summary>
        Public Overrides ReadOnly Property ExtraInformation As String
            Get
                Dim OutputResource As BacnetIPHardwareOutputResource = CType(IndexProperty.Resource, BacnetIPHardwareOutputResource)
                If OutputResource IsNot Nothing Then
                    Return EnumTools.GetEnumMemberDescription(GetType(BacnetIPOutputSignalType), OutputResource.SignalType.Value)
                Else
                    Return MyBase.ExtraInformation
                End If
            End Get
        End Property

        Public Overrides ReadOnly Property Category As BlockCategory
            Get
                Return BlockCategory.Output
            End Get
        End Property

#Region " ILimitedResource interface "
        ''' <summary>
        ''' Casts the "Index" entry created in CreateProperties; the cast fails if that entry is
        ''' replaced by another property type.
        ''' </summary>
        Public ReadOnly Property IndexProperty As LimitedResourceProperty Implements ILimitedResource.IndexProperty
            Get
                Return CType(Me.Properties("Index"), LimitedResourceProperty)
            End Get
        End Property

        ''' <summary>
        ''' Reads and writes go straight through IndexProperty.Value, with the getter converting the
        ''' stored value via CInt.
        ''' </summary>
        Public Property Index As Integer Implements ILimitedResource.Index
            Get
                Return CInt(IndexProperty.Value)
            End Get
            Set(ByVal Value As Integer)
                IndexProperty.Value = Value
            End Set
        End Property
#End Region

#Region " IResourceDrivenContent interface "
        ''' <summary>
        ''' Read by CreateProperties when the Index property is built, and exposed through
        ''' ILimitedResource.
        ''' </summary>
        Public Overridable ReadOnly Property ResourceType As Type Implements ILimitedResource.ResourceType
            Get
                Return GetType(BacnetIPHardwareOutputResource)
            End Get
        End Property
#End Region

#Region " ISelfResourceManageable interface "
        ''' <summary>
        ''' Excluded from serialization. VB runs field initializers in every constructor that calls
        ''' MyBase.New, including the deserialization one, so the flag starts True after loading as
        ''' well.
        ''' </summary>
        <NonSerialized()>
        Private m_ResourceManagementEnabled As Boolean = True
        Private Property ResourceManagementEnabled() As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
            Get
                Return Me.m_ResourceManagementEnabled
            End Get
            Set(ByVal value As Boolean)
                Me.m_ResourceManagementEnabled = value
            End Set
        End Property

        ''' <summary>
        ''' Always False; this block's ports come only from CreatePorts and CreateAlarmInputPorts.
        ''' </summary>
        Public ReadOnly Property UseDynamicPortCreation As Boolean Implements IDynamicIOBlock.UseDynamicPortCreation
            Get
                Return False
            End Get
        End Property
#End Region

        ''' <summary>
        ''' Each accessor below casts the port registered under its name in CreatePorts.
        ''' Browsable(False) keeps the accessors out of property grids.
        ''' </summary>
        <ComponentModel.Browsable(False)>
        Public ReadOnly Property InputInput As InputPort
            Get
                Return CType(InputPorts("Input"), InputPort)
            End Get
        End Property

        <ComponentModel.Browsable(False)>
        Public ReadOnly Property PriorityInput As InputPort
            Get
                Return CType(InputPorts("Priority"), InputPort)
            End Get
        End Property

        <ComponentModel.Browsable(False)>
        Public ReadOnly Property AlarmSetpointInput As InputPort
            Get
                Return CType(InputPorts("AlarmSetpoint"), InputPort)
            End Get
        End Property

        <ComponentModel.Browsable(False)>
        Public ReadOnly Property FeedbackInput As InputPort
            Get
                Return CType(InputPorts("Feedback"), InputPort)
            End Get
        End Property

        <ComponentModel.Browsable(False)>
        Public ReadOnly Property TriggerBroadcastInput As InputPort
            Get
                Return CType(InputPorts("TriggerBroadcast"), InputPort)
            End Get
        End Property

        <ComponentModel.Browsable(False)>
        Public ReadOnly Property TriggerTrendLogInput As InputPort
            Get
                Return CType(InputPorts("TriggerTrendLog"), InputPort)
            End Get
        End Property

        <ComponentModel.Browsable(False)>
        Public ReadOnly Property ResetElapsedActiveTimeInput As InputPort
            Get
                Return CType(InputPorts("ResetElapsedActiveTime"), InputPort)
            End Get
        End Property

        <ComponentModel.Browsable(False)>
        Public ReadOnly Property ResetChangeOfStateCountInput As InputPort
            Get
                Return CType(InputPorts("ResetChangeOfStateCount"), InputPort)
            End Get
        End Property

        <ComponentModel.Browsable(False)>
        Public ReadOnly Property AlarmInhibitInput As InputPort
            Get
                Return CType(InputPorts("AlarmInhibit"), InputPort)
            End Get
        End Property

        <ComponentModel.Browsable(False)>
        Public ReadOnly Property OutOutput As OutputPort
            Get
                Return CType(OutputPorts("Output"), OutputPort)
            End Get
        End Property

        <ComponentModel.Browsable(False)>
        Public ReadOnly Property NumberOutput As OutputPort
            Get
                Return CType(OutputPorts("Number"), OutputPort)
            End Get
        End Property

        <ComponentModel.Browsable(False)>
        Public ReadOnly Property OutOfServiceOutput As OutputPort
            Get
                Return CType(OutputPorts("OutOfService"), OutputPort)
            End Get
        End Property

        <ComponentModel.Browsable(False)>
        Public ReadOnly Property PriorityOutput As OutputPort
            Get
                Return CType(OutputPorts("Priority"), OutputPort)
            End Get
        End Property

        <ComponentModel.Browsable(False)>
        Public ReadOnly Property OverrideSwitchOutput As OutputPort
            Get
                Return CType(OutputPorts("OverrideSwitch"), OutputPort)
            End Get
        End Property

        <ComponentModel.Browsable(False)>
        Public ReadOnly Property OverridePotentiometerOutput As OutputPort
            Get
                Return CType(OutputPorts("OverridePotentiometer"), OutputPort)
            End Get
        End Property

        <ComponentModel.Browsable(False)>
        Public ReadOnly Property EffectiveOutput As OutputPort
            Get
                Return CType(OutputPorts("EffectiveOutput"), OutputPort)
            End Get
        End Property

        <ComponentModel.Browsable(False)>
        Public ReadOnly Property FaultOutput As OutputPort
            Get
                Return CType(OutputPorts("Fault"), OutputPort)
            End Get
        End Property

        <ComponentModel.Browsable(False)>
        Public ReadOnly Property ReliabilityOutput As OutputPort
            Get
                Return CType(OutputPorts("Reliability"), OutputPort)
            End Get
        End Property

        <ComponentModel.Browsable(False)>
        Public ReadOnly Property InAlarmOutput As OutputPort
            Get
                Return CType(OutputPorts("InAlarm"), OutputPort)
            End Get
        End Property

        <ComponentModel.Browsable(False)>
        Public ReadOnly Property ElapsedActiveTimeOutput As OutputPort
            Get
                Return CType(OutputPorts("ElapsedActiveTime"), OutputPort)
            End Get
        End Property

        <ComponentModel.Browsable(False)>
        Public ReadOnly Property ChangeOfStateCountOutput As OutputPort
            Get
                Return CType(OutputPorts("ChangeOfStateCount"), OutputPort)
            End Get
        End Property

#End Region

#Region " Methods "
        ''' <summary>
        ''' Does nothing, so the port availability and formats set by the last UpdateContent call
        ''' stay in place after the resource is detached.
        ''' </summary>
        Public Sub DeattachFromResource(ByVal resource As ConfigurableResource) Implements IResourceDrivenContent.DeattachFromResource
        End Sub

        ''' <summary>
        ''' Any resource not of type BacnetIPHardwareOutputResource makes the CType throw. A Nothing
        ''' resource passes the guard below, and then no port is changed.
        ''' </summary>
        Public Sub UpdateContent(ByVal resource As ConfigurableResource) Implements IResourceDrivenContent.UpdateContent
            Dim OutputResource As BacnetIPHardwareOutputResource = CType(resource, BacnetIPHardwareOutputResource)
            If OutputResource IsNot Nothing Then

                ' OverridePotentiometer port set format
                If OverridePotentiometerOutput.Format IsNot Nothing AndAlso TypeOf (OverridePotentiometerOutput.Format) Is EngineeringUnitsFormat Then
                    ' Update format only for the percent or milliamp units, depending on the signal type
                    Select Case CType(OverridePotentiometerOutput.Format, EngineeringUnitsFormat).Units.Id
                        ' Only a percent or milliampere format is touched. For example, a percent
                        ' format with an Analog0To20Milliamps signal becomes milliamperes, and a
                        ' milliampere format with any other signal returns to percent. Other units
                        ' are left alone.
                        Case EngineeringUnits.Percent
                            If OutputResource.SignalType.Value = BacnetIPOutputSignalType.Analog0To20Milliamps Then
                                OverridePotentiometerOutput.Format = New EngineeringUnitsFormat(UnitsManager.GetUnit(EngineeringUnits.Milliamperes))
                            End If

                        Case EngineeringUnits.Milliamperes
                            If OutputResource.SignalType.Value <> BacnetIPOutputSignalType.Analog0To20Milliamps Then
                                OverridePotentiometerOutput.Format = New EngineeringUnitsFormat(UnitsManager.GetUnit(EngineeringUnits.Percent))
                            End If
                    End Select
                End If

                ' Override (HOA) support decides whether the override switch, potentiometer and
                ' effective output ports are usable at all.
                Dim bHandleOverrideSwitchAndPotentiometer As Boolean = OutputResource.SupportsHOA()
                OverrideSwitchOutput.SetProgramOnly(Not bHandleOverrideSwitchAndPotentiometer)
                ' The potentiometer also needs a signal type other than Digital. For example, a
                ' resource that supports HOA but only Digital signals leaves the switch and
                ' effective output usable and the potentiometer program-only.
                OverridePotentiometerOutput.SetProgramOnly((Not bHandleOverrideSwitchAndPotentiometer OrElse Not OutputResource.SupportsNotOnlyType(BacnetIPOutputSignalType.Digital)))
                EffectiveOutput.SetProgramOnly(Not bHandleOverrideSwitchAndPotentiometer)

                ' Feedback is usable only for BinaryOutput objects.
                FeedbackInput.SetProgramOnly(OutputResource.ObjectType <> ObjectType.BinaryOutput)

                ' The base hook makes AlarmSetpoint usable only for AnalogOutput objects, and
                ' subclasses may replace that rule.
                UpdateAlarmInputPortsAvailability(OutputResource)
                ' If "None" Then we disable the contextual Trigger broadcast input
                TriggerBroadcastInput.SetProgramOnly(CInt(OutputResource.SignalType.Value) = 0 OrElse OutputResource.BroadcastMode.Value = BacnetIPNetworkValueBroadcastMode.None)

                ' The trend-log trigger is usable only when the resource is set to generate a
                ' trend log.
                TriggerTrendLogInput.SetProgramOnly(Not OutputResource.GenerateTrendLogProperty.Value)
                ' The two reset inputs here and the two outputs below are usable only for
                ' BinaryOutput objects. For example, an AnalogOutput resource leaves all four
                ' program-only.
                ResetElapsedActiveTimeInput.SetProgramOnly(OutputResource.ObjectType <> ObjectType.BinaryOutput)
                ResetChangeOfStateCountInput.SetProgramOnly(OutputResource.ObjectType <> ObjectType.BinaryOutput)

                ElapsedActiveTimeOutput.SetProgramOnly(OutputResource.ObjectType <> ObjectType.BinaryOutput)
                ChangeOfStateCountOutput.SetProgramOnly(OutputResource.ObjectType <> ObjectType.BinaryOutput)
            End If
        End Sub

        ''' <summary>
        ''' This rule applies the object-type check to the AlarmSetpoint input only. A subclass
        ''' whose CreateAlarmInputPorts adds other alarm ports overrides this method to cover them.
        ''' </summary>
        Protected Overridable Sub UpdateAlarmInputPortsAvailability(ByVal res As BacnetIPHardwareOutputResource)
            AlarmSetpointInput.SetProgramOnly(res.ObjectType <> ObjectType.AnalogOutput)
        End Sub

#End Region

    End Class

End Namespace
