' Models a time-category block bound to one schedule resource chosen by the integer Index,
' exposing current state, next state, time to next state, and hidden Number, Fault and Reliability
' outputs. CreateProperties registers Index as a LimitedResourceProperty typed to the schedule
' resource; Index, IndexProperty, ProgrammaticName and ExtraInformation all go through that one
' property. Both constructors recreate the ports, while formats are assigned only by the
' parameterless constructor. Resource management is switched through a flag that is implemented
' privately for ISelfResourceManageable.
Imports System.Runtime.Serialization
Imports System.Drawing
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Network.Data.Lon

Namespace Shapes.Blocks.ShortStack

    ''' <summary>Represents a schedule block used in a script.</summary>
    <Serializable()>
    <SinglePlatformRequirement("ShortStack")>
    <ContextualHelp(1159)>
    Public Class ShortStackSchedule
        Inherits Block
        Implements ISelfResourceManageable
        Implements ILimitedResource

        ''' <summary>Specifies whether resource management is enabled for this shape.</summary>
        <NonSerialized()>
        Private m_ResourceManagementEnabled As Boolean = True

        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                ' The chosen schedule's own name is shown only when the shape belongs to a
                ' document and the index resolves to a resource; otherwise the generic schedule
                ' resource display name is returned.
                If MyBase.Document IsNot Nothing AndAlso Me.IndexProperty.Resource IsNot Nothing Then
                    Return CType(Me.IndexProperty.Resource, ShortStackScheduleResource).GetDefaultNameToDisplay()
                Else
                    Return ResourceManager.GetResourceDisplayName(GetType(ShortStackScheduleResource))
                End If
            End Get
        End Property

        <Description("The index of the schedule."), DCCategory("General_CategoryAttribute_Design"), DefaultValue(0)>
        Public Property Index As Integer Implements ILimitedResource.Index
            Get
                ' Converts the stored object value to Integer; the resource that the number
                ' selects is read back through IndexProperty.Resource.
                Return CType(Me.IndexProperty.Value, Integer)
            End Get
            Set(value As Integer)
                Me.IndexProperty.Value = value
            End Set
        End Property

        Protected Overrides Function InternalGetImage() As Image
            Return (Shape.GetBlockImage("Scheduler"))
        End Function

        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return (BlockCategory.Time)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property IndexProperty() As LimitedResourceProperty Implements ILimitedResource.IndexProperty
            Get
                ' The "Index" name must match the one used in CreateProperties or this lookup
                ' fails.
                Return CType(Me.Properties("Index"), LimitedResourceProperty)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property ResourceType() As Type Implements ILimitedResource.ResourceType
            Get
                ' The same type is passed to the Index property in CreateProperties, so both
                ' report one kind of resource.
                Return GetType(ShortStackScheduleResource)
            End Get
        End Property

        ''' <summary>
        ''' Gets/Sets whether resource management is enabled for this shape.
        ''' </summary>
        Private Property ResourceManagementEnabled() As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
            Get
                ' The property is private, so this flag is reachable only through the
                ' ISelfResourceManageable interface.
                Return Me.m_ResourceManagementEnabled
            End Get
            Set(ByVal value As Boolean)
                Me.m_ResourceManagementEnabled = value
            End Set
        End Property

        <Browsable(False)>
        Public ReadOnly Property CurrentStateOutput() As OutputPort
            Get
                ' Each output accessor finds its port by the name given in CreatePorts.
                Return CType(Me.OutputPorts("CurrentState"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property NextStateOutput() As OutputPort
            Get
                Return CType(Me.OutputPorts("NextState"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property TimeToNextStateOutput() As OutputPort
            Get
                Return CType(Me.OutputPorts("TimeToNextState"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property NumberOutput() As OutputPort
            Get
                Return CType(Me.OutputPorts("Number"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property FaultOutput() As OutputPort
            Get
                ' Fault and Reliability exist on the schedule block but not on the calendar block,
                ' and both are created hidden.
                Return CType(Me.OutputPorts("Fault"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property ReliabilityOutput() As OutputPort
            Get
                Return CType(Me.OutputPorts("Reliability"), OutputPort)
            End Get
        End Property


        Public Overrides ReadOnly Property ExtraInformation() As String
            Get
                ' Returns the schedule's type name when the index has resolved and the resource
                ' has a type; otherwise it returns an empty string.
                If Me.IndexProperty.Resource IsNot Nothing Then
                    Dim schedule As ShortStackScheduleResource = DirectCast(Me.IndexProperty.Resource, ShortStackScheduleResource)
                    If schedule.Type IsNot Nothing Then
                        Return schedule.Type.TypeName
                    End If
                End If

                Return String.Empty
            End Get
        End Property

        Public Sub New()
            MyBase.New()
            CreatePorts()

            MyBase.Width = 156

            ' States use the occupancy network-variable type format, unlike the Boolean states of
            ' the calendar block, and the time to the next state is in minutes rather than days.
            Me.CurrentStateOutput.Format = New DrfFormat(New TypeFormatInfo("SNVT_occupancy"))
            Me.NextStateOutput.Format = New DrfFormat(New TypeFormatInfo("SNVT_occupancy"))
            Me.TimeToNextStateOutput.Format = New EngineeringUnitsFormat(Braretix.Network.Data.Units.EngineeringUnits.Minutes)
            Me.FaultOutput.Format = New BooleanFormat()
            ' Reliability values are shown through a named enumeration format looked up from the
            ' shared enumeration manager instance.
            Me.ReliabilityOutput.Format = CustomEnumerations.GeneralEnumerationManager.Instance.GetEnumerationFormat("ShortStack.Standard.Reliability")
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
            ' After deserialization the ports are rebuilt, but the formats set in the other
            ' constructor are not reassigned here.
            CreatePorts()
        End Sub


        ''' <summary>
        ''' Override this method to create this shape's properties.
        ''' </summary>
        Protected Overrides Sub CreateProperties()
            MyBase.Properties.Add(New LimitedResourceProperty("Index",
                                                              GetType(ShortStackScheduleResource)))
        End Sub

        Private Sub CreatePorts()
            Me.OutputPorts.Add(New OutputPort(Me, "CurrentState", PortType.Numeric))
            Me.OutputPorts.Add(New OutputPort(Me, "NextState", PortType.Numeric))
            Me.OutputPorts.Add(New OutputPort(Me, "TimeToNextState", PortType.Numeric))
            Me.OutputPorts.Add(New OutputPort(Me, "Number", PortType.Numeric))
            Me.OutputPorts.Add(New OutputPort(Me, "Fault", PortType.Numeric))
            Me.OutputPorts.Add(New OutputPort(Me, "Reliability", PortType.Numeric))
            ' CurrentState is the primary output; Number, Fault and Reliability are created but
            ' hidden.
            Me.CurrentStateOutput.SetIsPrimary(True)
            Me.NumberOutput.Visible = False
            Me.FaultOutput.Visible = False
            Me.ReliabilityOutput.Visible = False
        End Sub

        Public Overrides Function Clone() As Shape
            ' The new instance creates its own ports and formats; CopyShapeProperties then
            ' transfers property values such as Index.
            Dim block As ShortStackSchedule = New ShortStackSchedule
            MyBase.CopyShapeProperties(block)
            Return block
        End Function

    End Class

End Namespace
