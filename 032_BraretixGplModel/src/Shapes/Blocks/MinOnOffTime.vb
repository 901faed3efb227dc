' Builds a composite block whose Output is frozen while Enable and the inner timer output are both
' true, and otherwise follows whether Input differs from an internal constant. The timer is
' started inside a condition sub-composite with MinOn or MinOff (chosen by Input) multiplied by a
' time-base factor, and only when an edge-detecting sub-composite sees Output change outside a
' hold. CreateBlocks runs from both constructors and rebuilds the whole inner graph, including the
' unserialized m_InternalConstant3 reference. Both inner timers take their index from the block's
' single InternalTimerIndex property through linked properties. Changing TimeBase reruns
' AssignConstantValues to set the factor to 1, 60 or 3600 and, outside deserialization,
' AssignTimePortFormats to set the RemTime unit.
Imports System.ComponentModel
Imports System.Drawing

Namespace Shapes.Blocks

' ReSharper disable VirtualMemberCallInContructor
''' <summary>
''' A Min On Off Time block.
''' <para>
''' <c>[DC_P1229]</c>: Implement Resource management for Internal Timer Blocks (Behaviour) and linking task.
''' </para>
''' </summary>
<Serializable> _
<ContextualHelp(HelpTopics.Min_Max_Time_Blocks)> _
Public Class MinOnOffTime
    Inherits CompositeBlock
    Implements ISelfResourceManageable, IInternalTimerUser

    Public Overrides ReadOnly Property ProgrammaticName() As String
        Get
            Return "Min On Off Time"
        End Get
    End Property

    Protected Overrides Function InternalGetImage() As Image
        Return Shape.GetBlockImage("MinimumOnOff")
    End Function

    Public Overrides ReadOnly Property Category() As BlockCategory
        Get
            Return BlockCategory.Time
        End Get
    End Property

#Region " New properties "

    ''' <summary>
    ''' The internal timer index of the internal timer embedded in the block.
    ''' </summary>
    <Browsable(False)> _
   Public ReadOnly Property InternalTimerIndexProperty() As LimitedResourceProperty
        Get
            ' Relies on CreateProperties having already added the "InternalTimerIndex" entry; the
            ' cast gives the resource property that both inner timers' IndexProperty are linked to
            ' in CreateBlocks.
            Return CType(Properties("InternalTimerIndex"), LimitedResourceProperty)
        End Get
    End Property

    ''' <summary>
    ''' The internal timer index of the internal timer embedded in the block.
    ''' </summary>
    <Browsable(False)> _
    Public Property InternalTimerIndex() As Integer Implements IInternalTimerUser.InternalTimerIndex
        Get
            ' The limited-resource value is converted with CInt, so the index is exposed to
            ' IInternalTimerUser as a plain integer.
            Return CInt(InternalTimerIndexProperty.Value)
        End Get
        Set(ByVal value As Integer)
            InternalTimerIndexProperty.Value = value
        End Set
    End Property

#End Region

    ' Enabled by default
    <NonSerialized> _
    Private m_ResourceManagementEnabled As Boolean = True

    ' Self-resource managementable
    ''' <summary>
    ''' Gets or sets enable the self resource management.
    ''' </summary>
    ''' <value><c>true</c> to enable self resource management; otherwise, <c>false</c>.</value>
    Private Property ResourceManagementEnabled() As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
        Get
            Return m_ResourceManagementEnabled
        End Get
        Set(ByVal value As Boolean)
            ' Set state
            Me.m_ResourceManagementEnabled = value
        End Set
    End Property

    ''' <summary>
    ''' Gets a reference to the property "TimeBase".
    ''' </summary>
    <Browsable(False)> _
    Public ReadOnly Property TimeBaseProperty() As IntegerProperty
        Get
            Return CType(Properties("TimeBase"), IntegerProperty)
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the time base for the block. (Minimum On and Off time).
    ''' </summary>
    ''' <value>The time base.</value>
    <DCDescription("MinOnOffTime_TimeBase_DescriptionAttribute")> _
    <DCCategory("General_CategoryAttribute_Design")> _
    <DefaultValue(GetType(TimeBase), "Second")> _
    Public Property TimeBase() As TimeBase
        Get
            ' The value is stored as an integer, so it is converted to Integer first and then cast
            ' to the enum; an integer matching no member still casts and then matches no Case in
            ' AssignConstantValues or AssignTimePortFormats.
            Return CType(CInt(TimeBaseProperty.Value), TimeBase)
        End Get
        Set(ByVal value As TimeBase)
            ' The enum is written into the integer property; OnPropertyChanged compares against
            ' TimeBaseProperty to react to this change.
            TimeBaseProperty.Value = value
        End Set
    End Property

    Public Overrides ReadOnly Property ExtraInformation() As String
        Get
            ' For TimeBase.Minute this gives "TimeBase: " followed by the description attached to
            ' the Minute enum member.
            Return "TimeBase: " & Braretix.Shared.Tools.EnumTools.GetEnumMemberDescription(GetType(TimeBase), Me.TimeBase)
        End Get
    End Property

    ''' <summary>
    ''' Instantiate a new instance of <b>MinOnOffTime</b> block.
    ''' </summary>
    Public Sub New()
        ' The base constructor runs first, so the Properties collection read by CreateBlocks
        ' through InternalTimerIndexProperty is expected to be filled by then.
        MyBase.New()
        ' Create default blocks
        CreateBlocks()
        ' Shape size
        Width = 120
        ' Set default output format
        OutputPorts(0).Format = New BooleanFormat()
        ' Overwrites whatever AssignTimePortFormats(True) set inside CreateBlocks, so a new block
        ' always starts with a seconds unit on RemTime.
        OutputPorts("RemTime").Format = New EngineeringUnitsFormat(Braretix.Network.Data.Units.EngineeringUnits.TimeSecond)
    End Sub

    ''' <summary>
    ''' Serialization constructor
    ''' </summary>
    ''' <param name="info"></param>
    ''' <param name="context"></param>
    ''' <remarks></remarks>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        ' After restoring state, CreateBlocks rebuilds the inner graph and m_InternalConstant3,
        ' which is not serialized; RemTime is only given a format here if none was restored.
        MyBase.New(info, context)
        ' Create default blocks
        CreateBlocks()
    End Sub

    ''' <summary>
    ''' Creates the properties user need to enter for the block to work
    ''' </summary>
    Protected Overrides Sub CreateProperties()
        ' The InternalTimerIndex value is drawn from the InternalTimerResource pool. TimeBase
        ' defaults to 0, which the description text in CreateBlocks maps to Second.
        Properties.Add(New LimitedResourceProperty("InternalTimerIndex", GetType(Configuration.InternalTimerResource)))
        ' TimeBase, Enum with some labels
        Properties.Add(New IntegerProperty("TimeBase", 0, 0))
    End Sub

    ''' <summary>
    ''' Create default blocks.
    ''' </summary>
    Public Sub CreateBlocks()
        ' Each local below is a fresh inner block, and all are wired and added to Shapes in this
        ' one call, so calling it again would add a second set.
        PageSize = New Size(1100, 850)
        Dim internalTimer1 As New InternalTimer()
        ' Self resource management is turned off on the inner timer so its index comes only from
        ' the outer InternalTimerIndex property linked on the next line.
        DirectCast(internalTimer1, ISelfResourceManageable).ResourceManagementEnabled = False
        InternalTimerIndexProperty.AddLinkedProperty(internalTimer1.IndexProperty)
        Dim simpleCondition1 As New SimpleConditionalBlock()
        Dim internalNot1 As New [Not]()
        Dim minOnOffTimePart As New SimpleCompositeBlock()
        Dim switchOnMinOn_Off As New Switch()
        Dim switchOnEnableAndEvent As New Switch()
        Dim notEqual1 As New NotEqual()
        Dim internalConstant1 As New InternalConstantNumeric()
        Dim internalAnd1 As New [And]()
        Dim internalAnd2 As New [And]()
        Dim switchEnable As New Switch()
        Dim divide1 As New Divide()
        ' Create 2 internal constants
        Dim internalConstant2 As New InternalConstantNumeric()
        ' Declare constant variable for time base
        Dim constantTimeBase As New InternalConstantNumeric()
        ' The names given here are the keys used by the Me.InputPorts and Me.OutputPorts links
        ' further down and by OutputPorts("RemTime") in the constructor.
        CreateExportedInput("Input", PortType.Numeric, New Point(24, 336))
        CreateExportedInput("MinOn", PortType.Numeric, New Point(24, 156))
        CreateExportedInput("MinOff", PortType.Numeric, New Point(24, 216))
        CreateExportedInput("Enable", PortType.Numeric, New Point(24, 564))
        CreateExportedOutput("Output", PortType.Numeric, New Point(924, 324))
        CreateExportedOutput("RemTime", PortType.Numeric, New Point(912, 648))
        '
        simpleCondition1.CreateExportedInput("MinOn", PortType.Numeric, New Point(108, 204))
        ' Input and Next let the sub-composite pass the current value out, and LastIn brings it
        ' back one cycle later for edge detection.
        minOnOffTimePart.CreateExportedInput("Input", PortType.Numeric, New Point(144, 216))
        minOnOffTimePart.CreateExportedInput("LastIn", PortType.Numeric, New Point(144, 228))
        minOnOffTimePart.CreateExportedOutput("Output", PortType.Numeric, New Point(396, 180))
        minOnOffTimePart.CreateExportedOutput("Next", PortType.Numeric, New Point(252, 264))
        '
        CreateLink(internalTimer1.OutputPorts("Output"), internalAnd2.InputPorts("Input2"))
        CreateLink(internalTimer1.OutputPorts("Output"), switchEnable.InputPorts("On"))
        CreateLink(internalNot1.OutputPorts("Output"), internalAnd1.InputPorts("Input2"))
        ' Next is fed back into LastIn, so the sub-composite compares the current value with the
        ' one it saw before.
        CreateLink(minOnOffTimePart.OutputPorts("Next"), minOnOffTimePart.InputPorts("LastIn"))
        CreateLink(minOnOffTimePart.OutputPorts("Output"), internalAnd1.InputPorts("Input1"))
        CreateLink(switchOnMinOn_Off.OutputPorts("Output"), simpleCondition1.InputPorts("MinOn"))
        ' Feeding the switch output back into its own On input makes it repeat its last value
        ' whenever Select (Enable AND timer) is true.
        CreateLink(switchOnEnableAndEvent.OutputPorts("Output"), switchOnEnableAndEvent.InputPorts("On"))
        CreateLink(switchOnEnableAndEvent.OutputPorts("Output"), Me.OutputPorts("Output"))
        CreateLink(switchOnEnableAndEvent.OutputPorts("Output"), minOnOffTimePart.InputPorts("Input"))
        ' When not holding, Output becomes the result of Input not equal to internalConstant1.
        CreateLink(notEqual1.OutputPorts("Output"), switchOnEnableAndEvent.InputPorts("Off"))
        CreateLink(internalConstant1.OutputPorts("Output"), notEqual1.InputPorts("Input2"))
        ' The condition is enabled only when the output changed and no hold is active, since
        ' internalNot1 inverts the hold signal.
        CreateLink(internalAnd1.OutputPorts("Output"), simpleCondition1.InputPorts("Enabled"))
        CreateLink(internalAnd2.OutputPorts("Output"), internalNot1.InputPorts("Input"))
        CreateLink(internalAnd2.OutputPorts("Output"), switchOnEnableAndEvent.InputPorts("Select"))
        ' RemTime is the Enable-selected value divided by internalConstant2, which is linked to
        ' the time-base factor; for example 300 with TimeBase Minute gives 5.
        CreateLink(switchEnable.OutputPorts("Output"), divide1.InputPorts("Input1"))
        CreateLink(divide1.OutputPorts("Output"), Me.OutputPorts("RemTime"))
        CreateLink(internalConstant2.OutputPorts("Output"), divide1.InputPorts("Input2"))
        CreateLink(constantTimeBase.OutputPorts("Output"), switchEnable.InputPorts("Off"))
        ' Inner composite to Composite ports
        CreateLink(Me.InputPorts("Input"), switchOnMinOn_Off.InputPorts("Select"))
        CreateLink(Me.InputPorts("Input"), notEqual1.InputPorts("Input1"))
        CreateLink(Me.InputPorts("MinOn"), switchOnMinOn_Off.InputPorts("On"))
        CreateLink(Me.InputPorts("MinOff"), switchOnMinOn_Off.InputPorts("Off"))
        CreateLink(Me.InputPorts("Enable"), internalAnd2.InputPorts("Input1"))
        CreateLink(Me.InputPorts("Enable"), switchEnable.InputPorts("Select"))
        internalTimer1.Bounds = New Rectangle(48, 624, 108, 48)
        internalTimer1.Name = "Internal Timer"
        ' Simple condition
        simpleCondition1.PageSize = New Size(1100, 850)
        simpleCondition1.Bounds = New Rectangle(828, 516, 144, 60)
        internalNot1.Bounds = New Rectangle(360, 540, 84, 48)
        ' Min On off time composite
        minOnOffTimePart.PageSize = New Size(1100, 850)
        minOnOffTimePart.Bounds = New Rectangle(504, 420, 120, 60)
        switchOnMinOn_Off.Bounds = New Rectangle(132, 180, 84, 72)
        switchOnEnableAndEvent.Bounds = New Rectangle(360, 300, 84, 72)
        notEqual1.Bounds = New Rectangle(216, 312, 84, 60)
        internalConstant1.Bounds = New Rectangle(144, 348, 48, 12)
        internalAnd1.Bounds = New Rectangle(684, 528, 84, 60)
        internalAnd2.Bounds = New Rectangle(216, 540, 84, 60)
        switchEnable.Bounds = New Rectangle(492, 624, 84, 72)
        divide1.Bounds = New Rectangle(660, 624, 96, 60)
        internalConstant2.Bounds = New Rectangle(588, 660, 48, 12)
        constantTimeBase.Bounds = New Rectangle(420, 660, 48, 12)
        ' Inner blocks take part in the composite only once added to Shapes; links made above
        ' refer to them but do not add them.
        Me.Shapes.Add(internalTimer1)
        Me.Shapes.Add(simpleCondition1)
        Me.Shapes.Add(internalNot1)
        Me.Shapes.Add(minOnOffTimePart)
        Me.Shapes.Add(switchOnMinOn_Off)
        Me.Shapes.Add(switchOnEnableAndEvent)
        Me.Shapes.Add(notEqual1)
        Me.Shapes.Add(internalConstant1)
        Me.Shapes.Add(internalAnd1)
        Me.Shapes.Add(internalAnd2)
        Me.Shapes.Add(switchEnable)
        Me.Shapes.Add(divide1)
        Me.Shapes.Add(internalConstant2)
        Me.Shapes.Add(constantTimeBase)

        ' Restore simple condition blocks
        Dim internalTimer2 As New InternalTimer()
        ' The second timer also has self management turned off and is linked to the same index
        ' property, so both inner timer blocks are driven by the one block-level index.
        DirectCast(internalTimer2, ISelfResourceManageable).ResourceManagementEnabled = False
        InternalTimerIndexProperty.AddLinkedProperty(internalTimer2.IndexProperty)
        Dim internalConstant3 As New InternalConstantNumeric()
        ' The field keeps this constant reachable so AssignConstantValues can change the factor
        ' later.
        m_InternalConstant3 = internalConstant3
        ' internalConstant2, the RemTime divisor, follows this constant's value, so scaling and
        ' unscaling always use the same factor.
        m_InternalConstant3.ValueProperty.AddLinkedProperty(internalConstant2.ValueProperty)
        Dim multiply1 As New Multiply()
        ' The timer input is the selected minimum time times the factor; for example MinOff 2 with
        ' TimeBase Hour gives 2 × 3600 = 7200.
        CreateLink(internalConstant3.OutputPorts("Output"), multiply1.InputPorts("Input2"))
        CreateLink(multiply1.OutputPorts("Output"), internalTimer2.InputPorts("Input"))
        CreateLink(simpleCondition1.InputPorts("MinOn"), multiply1.InputPorts("Input1"))
        internalTimer2.Bounds = New Rectangle(504, 180, 108, 48)
        internalTimer2.Name = "Internal Timer"
        ' Starts at the Second factor; AssignConstantValues at the end of CreateBlocks replaces it
        ' with the value for the current TimeBase.
        internalConstant3.SingleValue = 1
        internalConstant3.Bounds = New Rectangle(240, 216, 48, 12)
        ' The text records the same TimeBase-to-factor mapping that AssignConstantValues applies
        ' in code, so the two must be kept in step.
        internalConstant3.Description = "Prop:Name=TimeBase;" & Environment.NewLine _
                                   & "DefaultValue=Second;" & Environment.NewLine _
                                   & "Description=Time base for the minimum time inputs;" & Environment.NewLine _
                                   & "Browsable=True;" & Environment.NewLine _
                                   & "DataType=Enum:TimeBase(Second:0, Minute:1, Hour:2);" & Environment.NewLine _
                                   & "LinkType=Conditional;" & Environment.NewLine _
                                   & "Condition=" & Environment.NewLine _
                                   & "If Me.TimeBase = TimeBase.Second Then" & Environment.NewLine _
                                   & "    <varName>.Value = 1" & Environment.NewLine _
                                   & "ElseIf Me.TimeBase = TimeBase.Minute Then" & Environment.NewLine _
                                   & "    <varName>.Value = 60" & Environment.NewLine _
                                   & "ElseIf Me.TimeBase = TimeBase.Hour Then" & Environment.NewLine _
                                   & "    <varName>.Value = 3600" & Environment.NewLine _
                                   & "End If"
        multiply1.Bounds = New Rectangle(336, 180, 96, 60)
        simpleCondition1.Shapes.Add(internalTimer2)
        simpleCondition1.Shapes.Add(internalConstant3)
        simpleCondition1.Shapes.Add(multiply1)

        ' Restore minOnOffTimePart blocks
        Dim lastInXor As New [Xor]()
        ' The Xor output is true when Input and LastIn differ, so the sub-composite's Output marks
        ' a change of the block output since the previous value.
        CreateLink(lastInXor.OutputPorts("Output"), minOnOffTimePart.OutputPorts("Output"))
        CreateLink(minOnOffTimePart.InputPorts("Input"), lastInXor.InputPorts("Input1"))
        CreateLink(minOnOffTimePart.InputPorts("Input"), minOnOffTimePart.OutputPorts("Next"))
        CreateLink(minOnOffTimePart.InputPorts("LastIn"), lastInXor.InputPorts("Input2"))
        lastInXor.Bounds = New Rectangle(252, 192, 96, 60)
        minOnOffTimePart.Shapes.Add(lastInXor)

        ' Runs after m_InternalConstant3 is set, so the factor reflects a TimeBase that may
        ' already have been restored.
        AssignConstantValues()

        ' Passing True keeps any format already present, such as one restored by deserialization.
        AssignTimePortFormats(True)
    End Sub

    ''' <summary>
    ''' Clones this instance.
    ''' </summary>
    ''' <returns></returns>
    Public Overrides Function Clone() As Shape
        ' The new instance builds its own inner graph in its constructor; only shape properties
        ' are then copied from this block.
        Dim copy As New MinOnOffTime()
        CopyShapeProperties(copy)
        Return copy
    End Function

    ''' <summary>
    ''' Assigns the format of the time output port depending on the time base.
    ''' </summary>
    ''' <param name="onlyIfNotSet">Indicates whether the format should be assigned only
    ''' if not yet set (format is <c>Nothing</c>)</param>
    Private Sub AssignTimePortFormats(ByVal onlyIfNotSet As Boolean)
        ' DirectCast passes Nothing through, so a missing RemTime port is caught by the check
        ' below instead of failing here.
        Dim outputPort As ExportedOutputPort = DirectCast(OutputPorts("RemTime"), ExportedOutputPort)

        If outputPort IsNot Nothing Then
            ' With onlyIfNotSet True an existing format is kept; with False the format is always
            ' replaced to match TimeBase.
            If Not onlyIfNotSet OrElse outputPort.Format Is Nothing Then
                ' A TimeBase outside Second, Minute and Hour has no Case, so the format is left as
                ' it was.
                Select Case Me.TimeBase
                    Case Global.Braretix.Gpl.Model.Shapes.Blocks.TimeBase.Second
                        outputPort.Format = New EngineeringUnitsFormat(Braretix.Network.Data.Units.EngineeringUnits.TimeSecond)
                    Case Global.Braretix.Gpl.Model.Shapes.Blocks.TimeBase.Minute
                        outputPort.Format = New EngineeringUnitsFormat(Braretix.Network.Data.Units.EngineeringUnits.TimeMinute)
                    Case Global.Braretix.Gpl.Model.Shapes.Blocks.TimeBase.Hour
                        outputPort.Format = New EngineeringUnitsFormat(Braretix.Network.Data.Units.EngineeringUnits.TimeHour)
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' Not serialized, so it is valid only after CreateBlocks has run in one of the constructors.
    ''' </summary>
    <NonSerialized> _
    Private m_InternalConstant3 As InternalConstantNumeric

    ''' <summary>
    ''' Called when a property of the current block has changed.
    ''' </summary>
    ''' <param name="prop"></param>
    ''' <param name="oldValue"></param>
    ''' <param name="newValue"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnPropertyChanged(ByVal prop As ShapeProperty, ByVal oldValue As Object, ByVal newValue As Object)
        ' Only TimeBase changes affect the factor and the unit; all other properties go straight
        ' to the base handler.
        If prop Is TimeBaseProperty Then
            AssignConstantValues()

            ' During deserialization the restored RemTime format is kept rather than being
            ' overwritten from TimeBase.
            If Not Deserializing Then
                AssignTimePortFormats(False)
            End If
        End If

        ' The base handler is still called after the block's own updates, so its processing sees
        ' the factor already changed.
        MyBase.OnPropertyChanged(prop, oldValue, newValue)
    End Sub

    ''' <summary>
    ''' Assigns the values of the constant blocks depending on the time base.
    ''' </summary>
    Private Sub AssignConstantValues()
        ' The constant is absent until CreateBlocks has assigned it, for instance if TimeBase
        ' changes while the base constructor is still running, so there is nothing to update then.
        If m_InternalConstant3 Is Nothing Then
            Return
        End If

        ' Second, Minute and Hour give factors 1, 60 and 3600, the number of seconds in one unit;
        ' any other TimeBase leaves the factor unchanged.
        Select Case Me.TimeBase
            Case Global.Braretix.Gpl.Model.Shapes.Blocks.TimeBase.Second
                m_InternalConstant3.SingleValue = 1
                Exit Select
            Case Global.Braretix.Gpl.Model.Shapes.Blocks.TimeBase.Minute
                m_InternalConstant3.SingleValue = 60
                Exit Select
            Case Global.Braretix.Gpl.Model.Shapes.Blocks.TimeBase.Hour
                m_InternalConstant3.SingleValue = 3600
                Exit Select
        End Select
    End Sub

End Class
' ReSharper restore VirtualMemberCallInContructor

End Namespace
