' Defines a diagram block bound to one BACnet calendar resource through an Index property of
' limited-resource type, with four numeric output ports. The parameterless constructor builds the
' ports and then sets their formats. The deserialization constructor only rebuilds the ports after
' the base has restored the properties. The block's programmatic name follows the assigned
' resource while the block is in a document, and cloning starts a fresh block before copying shape
' properties into it.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.Bacnet

Namespace Shapes.Blocks.Bacnet

    ''' <summary>
    ''' Block for a BACnet calendar resource; the state outputs are booleans and the time to the
    ''' next state is in days.
    ''' </summary>
    <Serializable(), _
    SinglePlatformRequirement("Bacnet"), _
    ContextualHelp(988)> _
    Public Class BacnetCalendar
        Inherits Block
        Implements ISelfResourceManageable
        Implements ILimitedResource

#Region " Fields "

        ''' <summary>
        ''' Left out of serialization, but the deserialization constructor still runs field
        ''' initializers, so a loaded block starts with resource management enabled again.
        ''' </summary>
        <NonSerialized()> _
        Private m_ResourceManagementEnabled As Boolean = True

#End Region

#Region " Overridable properties "

        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                ' Uses the assigned resource's name once the block is in a document and has a
                ' resource; otherwise the generic resource display name.
                If Document IsNot Nothing AndAlso Me.IndexProperty.Resource IsNot Nothing Then
                    ' AndAlso keeps Resource from being read when there is no document. CType
                    ' throws if the resource is not a calendar resource, and CreateProperties
                    ' builds the index property with that resource type.
                    Return CType(Me.IndexProperty.Resource, BacnetCalendarResource).GetDefaultNameToDisplay()
                End If
                Return Configuration.ResourceManager.GetResourceDisplayName(GetType(BacnetCalendarResource))
            End Get
        End Property

#End Region

#Region "IndexProperty Property"
        Public Property Index() As Integer Implements ILimitedResource.Index
            Get
                ' If the property value is Nothing, CInt yields 0.
                Return CInt(IndexProperty.Value)
            End Get
            Set(ByVal value As Integer)
                IndexProperty.Value = value
            End Set
        End Property


        Public ReadOnly Property IndexProperty() As LimitedResourceProperty Implements ILimitedResource.IndexProperty
            Get
                ' The key must match the name used in CreateProperties, and the cast throws if
                ' that entry is another kind of property.
                Return CType(Properties("Index"), LimitedResourceProperty)
            End Get
        End Property


#End Region

        Protected Overrides Function InternalGetImage() As System.Drawing.Image
            Return Shape.GetBlockImage("Scheduler")
        End Function

        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.Time
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property ResourceType() As Type Implements ILimitedResource.ResourceType
            Get
                Return GetType(BacnetCalendarResource)
            End Get
        End Property

        ''' <summary>
        ''' Being Private, the flag can only be read or set through the ISelfResourceManageable
        ''' interface.
        ''' </summary>
        Private Property SelfResourceManagementEnabled() As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
            Get
                Return m_ResourceManagementEnabled
            End Get
            Set(ByVal value As Boolean)
                m_ResourceManagementEnabled = value
            End Set
        End Property

#Region "CurrentStateOutput  Property"
        <Browsable(False)> _
        Public ReadOnly Property CurrentStateOutput() As OutputPort
            Get
                Return CType(OutputPorts("CurrentState"), OutputPort)
            End Get
        End Property

#End Region

#Region "NextStateOutput  Property"
        <Browsable(False)> _
        Public ReadOnly Property NextStateOutput() As OutputPort
            Get
                Return CType(OutputPorts("NextState"), OutputPort)
            End Get
        End Property

#End Region

#Region "TimeToNextStateOutput  Property"
        <Browsable(False)> _
        Public ReadOnly Property TimeToNextStateOutput() As OutputPort
            Get
                Return CType(OutputPorts("TimeToNextState"), OutputPort)
            End Get
        End Property
#End Region

#Region "NumberOutput  Property"
        <Browsable(False)> _
        Public ReadOnly Property NumberOutput() As OutputPort
            Get
                Return CType(OutputPorts("Number"), OutputPort)
            End Get
        End Property
#End Region


#Region "Constructors"

        Public Sub New()
            ' The output properties used below find their ports by name, so the ports must exist
            ' before any format is assigned.
            CreatePorts()

            Width = 156
            ' Unlike the schedule, both state outputs are boolean and nothing keeps their formats
            ' in step.
            CurrentStateOutput.Format = New BooleanFormat()
            NextStateOutput.Format = New BooleanFormat()
            TimeToNextStateOutput.Format = New EngineeringUnitsFormat(Network.Data.Units.EngineeringUnits.days)
        End Sub

        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)

            ' Ports are not serialized, so they are recreated after the base constructor has
            ' restored the properties.
            CreatePorts()
        End Sub

#End Region

#Region "Port creation"

        Protected Overrides Sub CreateProperties()
            Properties.Add(New LimitedResourceProperty("Index", GetType(BacnetCalendarResource)))
        End Sub

        Private Sub CreatePorts()

            ' Every port is created as numeric; the boolean and day formats are laid on top of
            ' that type in the parameterless constructor.
            OutputPorts.Add(New OutputPort(Me, "CurrentState", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "NextState", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "TimeToNextState", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "Number", PortType.Numeric))

            ' Number stays hidden; CurrentState is the primary output.
            NumberOutput.Visible = False

            Me.CurrentStateOutput.SetIsPrimary(True)

        End Sub
#End Region

#Region "Cloning"
        Public Overrides Function Clone() As Shape
            ' The default constructor gives the copy its own ports with default formats, and
            ' CopyShapeProperties then fills it from this block.
            Dim newBlock As New BacnetCalendar()
            CopyShapeProperties(newBlock)
            Return newBlock
        End Function
#End Region

    End Class

End Namespace
