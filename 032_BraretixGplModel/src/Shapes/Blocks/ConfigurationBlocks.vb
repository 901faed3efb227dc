' Defines three device blocks: a hardware input, a hardware output and a real-time clock. Each
' derives from Block and builds its fixed set of named ports in CreatePorts, which both the
' default and the deserialization constructor call. The two hardware blocks bind themselves to a
' device channel through an "Index" LimitedResourceProperty registered in CreateProperties. Index
' reads and writes that property's value, and ProgrammaticName and ExtraInformation derive their
' text from it and from the resource it resolves to. On the hardware blocks only the first output,
' "Output", stays visible; the other status outputs are hidden as soon as they are created. Clone
' builds a fresh instance through the default constructor and then copies the shape properties
' onto it.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.NeuronChip
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports System.Runtime.Serialization

Namespace Shapes.Blocks
    ''' <summary>
    ''' Input block tied to one NeuronChipHardwareInput channel. It reports that channel through
    ''' ILimitedResource and takes part in self resource management through ISelfResourceManageable.
    ''' </summary>
    <Serializable()> _
    <SinglePlatformRequirement("Lon")> _
    <ContextualHelp(133)> _
    Public Class HardwareInput
        Inherits Block
        Implements ISelfResourceManageable, ILimitedResource

#Region " Fields "

        ''' <summary>
        ''' Determine if the block should manage the resources itself.
        ''' </summary>
        <NonSerialized()> _
        Private m_ResourceManagementEnabled As Boolean = True

#End Region

#Region "Specific Shape Properties"

        ''' <summary>
        ''' Only a block placed in a document reads Index, and the name it returns is one-based:
        ''' Index 0 gives "Hardware Input 1", Index 4 gives "Hardware Input 5".
        ''' </summary>
        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                If Me.Document IsNot Nothing Then
                    Return "Hardware Input " & (Me.Index + 1).ToString()
                End If

                Return "Hardware Input"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As Image
            Return GetBlockImage("HardwareInput")
        End Function

        ''' <summary>
        ''' Get the specified category for the current block.
        ''' </summary>
        ''' <returns>The block's category.</returns>
        ''' <remarks>Overriden to specify a Category for a Block.</remarks>
        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.Input
            End Get
        End Property 'Category

        ''' <summary>
        ''' Shows the signal type of the assigned channel under the block; with no resolved resource
        ''' the text is empty.
        ''' </summary>
        Public Overrides ReadOnly Property ExtraInformation() As String
            Get
                If Me.IndexProperty.Resource IsNot Nothing Then
                    ' DirectCast fails if the resolved resource is any type other than
                    ' NeuronChipHardwareInput, which is the type registered for "Index" in
                    ' CreateProperties.
                    Dim hardwareInput As NeuronChipHardwareInput = DirectCast(Me.IndexProperty.Resource, NeuronChipHardwareInput)
                    Return hardwareInput.GetSignalTypeDescription()
                Else
                    Return String.Empty
                End If
            End Get
        End Property

        ''' <summary>
        ''' Return the limited hardware input resource index.
        ''' </summary>
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property IndexProperty() As LimitedResourceProperty Implements ILimitedResource.IndexProperty
            Get
                ' The key must match the name used in CreateProperties, and Index,
                ' ExtraInformation and the ILimitedResource interface all go through this lookup.
                Return DirectCast(Me.Properties("Index"), LimitedResourceProperty)
            End Get
        End Property

        ''' <summary>
        ''' Obtain the current selected channel.
        ''' </summary>
        ''' <returns>The index of the selected channel.</returns>
        Public Property Index() As Integer Implements ILimitedResource.Index
            Get
                ' The stored value is converted with CInt; it is a zero-based channel number,
                ' which is why ProgrammaticName adds one to it.
                Return CInt(Me.IndexProperty.Value)
            End Get
            Set(ByVal value As Integer)
                Me.IndexProperty.Value = value
            End Set
        End Property

        ''' <summary>
        ''' Return the resource type.
        ''' </summary>
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property ResourceType() As Type Implements ILimitedResource.ResourceType
            Get
                ' Must stay the same type that CreateProperties passes to the
                ' LimitedResourceProperty.
                Return GetType(NeuronChipHardwareInput)
            End Get
        End Property
#End Region

#Region " ISelfResourceManageable Implements "

        ''' <summary>
        ''' Private, so it can only be reached through ISelfResourceManageable. The field is
        ''' NonSerialized, but its initializer runs in each constructor, so a loaded block also
        ''' starts with management enabled.
        ''' </summary>
        Private Property ResourceManagementEnabledImpl() As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
            Get
                Return m_ResourceManagementEnabled
            End Get
            Set(ByVal value As Boolean)
                m_ResourceManagementEnabled = value
            End Set
        End Property

#End Region

#Region " Public properties "

        ''' <summary>
        ''' Return the input port that enables the input clear pulse.
        ''' </summary>
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property ClearPulseInput() As InputPort
            Get
                ' Ports are found by the names given in CreatePorts; renaming a port there breaks
                ' this accessor and the ones below.
                Return CType(Me.InputPorts("ClrPulse"), InputPort)
            End Get
        End Property

        ''' <summary>
        ''' Return the output port with the requested ID.
        ''' </summary>
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property OutOutput() As OutputPort
            Get
                Return CType(Me.OutputPorts("Output"), OutputPort)
            End Get
        End Property

        ''' <summary>
        ''' Return the output port with the requested ID.
        ''' </summary>
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property ModeOutput() As OutputPort
            Get
                Return CType(Me.OutputPorts("Mode"), OutputPort)
            End Get
        End Property

        ''' <summary>
        ''' Return the output port with the requested ID.
        ''' </summary>
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property OverrideOutput() As OutputPort
            Get
                Return CType(Me.OutputPorts("Override"), OutputPort)
            End Get
        End Property

        ''' <summary>
        ''' Return the output port with the requested ID.
        ''' </summary>
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property ElectricalAlarmOutput() As OutputPort
            Get
                Return CType(Me.OutputPorts("ElectAlm"), OutputPort)
            End Get
        End Property
#End Region

#Region "Constructor/Destructor"

        ''' <summary>
        ''' Width and the MANUAL/AUTO labels on the Mode port are set only in this constructor, not
        ''' when loading. Clone goes through here, so clones get them before their properties are
        ''' copied.
        ''' </summary>
        Public Sub New()
            CreatePorts()
            Me.Width = 120
            ' ModeOutput can only be called after CreatePorts, because the "Mode" port does not
            ' exist before then.
            Me.ModeOutput.Format = New BooleanFormat("MANUAL", "AUTO")
        End Sub

        ''' <summary>
        ''' The base deserialization runs first; CreatePorts then adds the named ports that the
        ''' accessors expect on a loaded block.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
            CreatePorts()
        End Sub

#End Region

#Region " Public methods "

        ''' <summary>
        ''' Registers the "Index" resource property that IndexProperty, Index and ExtraInformation
        ''' read.
        ''' </summary>
        Protected Overrides Sub CreateProperties()
            Me.Properties.Add(New LimitedResourceProperty("Index", GetType(NeuronChipHardwareInput)))
        End Sub

#End Region

#Region " Private methods "

        Private Sub CreatePorts()

            Me.InputPorts.Add(New InputPort(Me, "ClrPulse", PortType.Numeric))
            Me.OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric))
            Me.OutputPorts.Add(New OutputPort(Me, "Mode", PortType.Numeric))
            Me.OutputPorts.Add(New OutputPort(Me, "Override", PortType.Numeric))
            Me.OutputPorts.Add(New OutputPort(Me, "ElectAlm", PortType.Numeric))

            ' The clear pulse input is created so that ClearPulseInput can find it, but it is not
            ' shown on the block.
            Me.InputPorts("ClrPulse").Visible = False

            ' Marks "Output" as the block's primary port.
            Me.OutOutput.SetIsPrimary(True)

            ' The loop starts at 1, so index 0, the "Output" port added first, stays visible while
            ' Mode, Override and ElectAlm are hidden. Adding a port ahead of Output would hide the
            ' wrong one.
            For i As Integer = 1 To Me.OutputPorts.Count - 1
                Me.OutputPorts(i).Visible = False
            Next i

        End Sub

#End Region

#Region "Cloning function"

        ''' <summary>
        ''' The new instance already has its ports from the default constructor, so only the shape
        ''' properties need copying.
        ''' </summary>
        Public Overrides Function Clone() As Shape
            Dim cloned As New HardwareInput()
            CopyShapeProperties(cloned)
            Return cloned
        End Function
        
#End Region

    End Class 'HardwareInput

    ''' <summary>
    ''' The block for real-time clock function.
    ''' </summary>
    <Serializable()> _
    <SinglePlatformRequirement("RTC")> _
    <SinglePlatformRequirement("Lon")> _
    <ContextualHelp(171)> _
    Public Class RealTimeClock
        Inherits Block

#Region "Specific Shape Properties"

        ''' <summary>
        ''' Real-time clock block with no inputs and seven numeric outputs, one for each date and
        ''' time field.
        ''' </summary>
        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                Return "Real Time Clock"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As Image
            Return GetBlockImage("Rtc")
        End Function

        ''' <summary>
        ''' Get the specified category for the current block.
        ''' </summary>
        ''' <returns>The block's category.</returns>
        ''' <remarks>Overriden to specify a Category for a Block.</remarks>
        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.Time
            End Get
        End Property 'Category

        ''' <summary>
        ''' These accessors look up output ports by the names added in CreatePorts and are hidden
        ''' from the property grid.
        ''' </summary>
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property YearOutput() As OutputPort
            Get
                Return CType(Me.OutputPorts("Year"), OutputPort)
            End Get
        End Property
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property MonthOutput() As OutputPort
            Get
                Return CType(Me.OutputPorts("Month"), OutputPort)
            End Get
        End Property
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property DayOutput() As OutputPort
            Get
                Return CType(Me.OutputPorts("Day"), OutputPort)
            End Get
        End Property
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property HourOutput() As OutputPort
            Get
                Return CType(Me.OutputPorts("Hour"), OutputPort)
            End Get
        End Property
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property MinuteOutput() As OutputPort
            Get
                Return CType(Me.OutputPorts("Minute"), OutputPort)
            End Get
        End Property
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property SecondOutput() As OutputPort
            Get
                Return CType(Me.OutputPorts("Second"), OutputPort)
            End Get
        End Property
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property DayOfWeekOutput() As OutputPort
            Get
                Return CType(Me.OutputPorts("DayOfWeek"), OutputPort)
            End Get
        End Property

#End Region

#Region "Constructor/Destructor"

        ''' <summary>
        ''' Width is set only for newly created blocks, not for deserialized ones.
        ''' </summary>
        Public Sub New()
            CreatePorts()
            Me.Width = 120
        End Sub

        ''' <summary>
        ''' Rebuilds the seven output ports after base deserialization.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
            CreatePorts()
        End Sub

#End Region

        ''' <summary>
        ''' Ports are added in the order Year, Month, Day, DayOfWeek, Hour, Minute, Second. A
        ''' positional index therefore does not follow the order of the accessors above: index 3 is
        ''' DayOfWeek and index 4 is Hour.
        ''' </summary>
        Private Sub CreatePorts()
            Me.OutputPorts.Add(New OutputPort(Me, "Year", PortType.Numeric))
            Me.OutputPorts.Add(New OutputPort(Me, "Month", PortType.Numeric))
            Me.OutputPorts.Add(New OutputPort(Me, "Day", PortType.Numeric))
            Me.OutputPorts.Add(New OutputPort(Me, "DayOfWeek", PortType.Numeric))
            Me.OutputPorts.Add(New OutputPort(Me, "Hour", PortType.Numeric))
            Me.OutputPorts.Add(New OutputPort(Me, "Minute", PortType.Numeric))
            Me.OutputPorts.Add(New OutputPort(Me, "Second", PortType.Numeric))
        End Sub

        Public Overrides Function Clone() As Shape
            Dim cloned As New RealTimeClock()
            CopyShapeProperties(cloned)
            Return cloned
        End Function
    End Class 'RealTimeClock

    ''' <summary>
    ''' Output counterpart of HardwareInput, tied to a NeuronChipHardwareOutput channel. The
    ''' debugger display reads Name and Index.
    ''' </summary>
    <Serializable()> _
    <SinglePlatformRequirement("Lon")> _
    <ContextualHelp(134)> _
    <System.Diagnostics.DebuggerDisplay("Name = {Name} Index = {Index}")> _
    Public Class HardwareOutput
        Inherits Block
        Implements ISelfResourceManageable, ILimitedResource

#Region " Fields "

        ''' <summary>
        ''' Determine if the block should manage the resources itself.
        ''' </summary>
        <NonSerialized()> _
        Private m_ResourceManagementEnabled As Boolean = True

#End Region

#Region "Specific Shape Properties"

        ''' <summary>
        ''' Same one-based naming as the input block: Index 2 in a document gives "Hardware Output
        ''' 3".
        ''' </summary>
        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                If Me.Document IsNot Nothing Then
                    Return "Hardware Output " & (Me.Index + 1).ToString()
                End If

                Return "Hardware Output"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As Image
            Return GetBlockImage("HardwareOutput")
        End Function

        ''' <summary>
        ''' Get the specified category for the current block.
        ''' </summary>
        ''' <returns>The block's category.</returns>
        ''' <remarks>Overriden to specify a Category for a Block.</remarks>
        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.Output
            End Get
        End Property 'Category

        ''' <summary>
        ''' Empty until the index property resolves a resource. When it does, the resource must be a
        ''' NeuronChipHardwareOutput for the cast to succeed.
        ''' </summary>
        Public Overrides ReadOnly Property ExtraInformation() As String
            Get
                If Me.IndexProperty.Resource IsNot Nothing Then
                    Dim hardwareOutput As NeuronChipHardwareOutput = DirectCast(Me.IndexProperty.Resource,  _
                        NeuronChipHardwareOutput)
                    Return hardwareOutput.GetSignalTypeDescription()
                Else
                    Return String.Empty
                End If
            End Get
        End Property

        ''' <summary>
        ''' Return the limited hardware output resource index.
        ''' </summary>
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property IndexProperty() As LimitedResourceProperty Implements ILimitedResource.IndexProperty
            Get
                Return DirectCast(Me.Properties("Index"), LimitedResourceProperty)
            End Get
        End Property


        ''' <summary>
        ''' Obtain the current selected channel.
        ''' </summary>
        ''' <returns>The index of the selected channel.</returns>
        Public Property Index() As Integer Implements ILimitedResource.Index
            Get
                Return CInt(Me.IndexProperty.Value)
            End Get
            Set(ByVal value As Integer)
                ' Writes go straight to the shared resource property, which is also what
                ' ProgrammaticName and ExtraInformation read.
                Me.IndexProperty.Value = value
            End Set
        End Property

        ''' <summary>
        ''' Return the resource type.
        ''' </summary>
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property ResourceType() As Type Implements ILimitedResource.ResourceType
            Get
                Return GetType(NeuronChipHardwareOutput)
            End Get
        End Property

        ''' <summary>
        ''' Return the output port with the requested ID.
        ''' </summary>
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property OutOutput() As OutputPort
            Get
                Return CType(Me.OutputPorts("Output"), OutputPort)
            End Get
        End Property

        ''' <summary>
        ''' Return the output port with the requested ID.
        ''' </summary>
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property ModeOutput() As OutputPort
            Get
                Return CType(Me.OutputPorts("Mode"), OutputPort)
            End Get
        End Property

        ''' <summary>
        ''' Return the output port with the requested ID.
        ''' </summary>
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property HardwareOverrideStateOutput() As OutputPort
            Get
                Return CType(Me.OutputPorts("HwOvrSt"), OutputPort)
            End Get
        End Property

        ''' <summary>
        ''' Return the output port with the requested ID.
        ''' </summary>
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property HardwareOverrideValueOutput() As OutputPort
            Get
                Return CType(Me.OutputPorts("HwOvrVal"), OutputPort)
            End Get
        End Property


#End Region

#Region " ISelfResourceManageable Implements "

        ''' <summary>
        ''' Hidden from the property grid; the state lives in a NonSerialized field that is reset to
        ''' True in every constructor.
        ''' </summary>
        <System.ComponentModel.Browsable(False)> _
        Private Property ResourceManagementEnabledImpl() As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
            Get
                Return m_ResourceManagementEnabled
            End Get
            Set(ByVal value As Boolean)
                m_ResourceManagementEnabled = value
            End Set
        End Property

#End Region

        ''' <summary>
        ''' As with the input block, Width and the Mode labels are set only here, so they are not
        ''' applied by the deserialization constructor.
        ''' </summary>
        Public Sub New()
            CreatePorts()
            Me.Width = 120
            Me.ModeOutput.Format = New BooleanFormat("MANUAL", "AUTO")
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
            CreatePorts()
        End Sub

#Region " Public methods "

        ''' <summary>
        ''' Registers the "Index" property with NeuronChipHardwareOutput, matching ResourceType and
        ''' the cast in ExtraInformation.
        ''' </summary>
        Protected Overrides Sub CreateProperties()
            Me.Properties.Add(New LimitedResourceProperty("Index", GetType(NeuronChipHardwareOutput)))
        End Sub

#End Region

#Region " Private methods "

        Private Sub CreatePorts()

            ' Unlike the input block, this one has a visible "Input" port that carries the value
            ' to drive onto the channel.
            Me.InputPorts.Add(New InputPort(Me, "Input", PortType.Numeric))
            Me.OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric))
            Me.OutputPorts.Add(New OutputPort(Me, "Mode", PortType.Numeric))
            Me.OutputPorts.Add(New OutputPort(Me, "HwOvrSt", PortType.Numeric))
            Me.OutputPorts.Add(New OutputPort(Me, "HwOvrVal", PortType.Numeric))

            ' "Output" was added first, so it is index 0; the loop below relies on that position
            ' to leave it visible.
            Me.OutOutput.SetIsPrimary(True)

            ' Hides Mode, HwOvrSt and HwOvrVal, which were added at indices 1 to 3.
            For i As Integer = 1 To Me.OutputPorts.Count - 1
                Me.OutputPorts(i).Visible = False
            Next i

        End Sub

#End Region

#Region "Cloning function"

        ''' <summary>
        ''' The clone gets ports, width and Mode labels from the default constructor before the
        ''' properties are copied.
        ''' </summary>
        Public Overrides Function Clone() As Shape
            Dim cloned As New HardwareOutput()
            CopyShapeProperties(cloned)
            Return cloned
        End Function

#End Region

    End Class 'HardwareOutput
End Namespace
