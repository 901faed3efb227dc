' Defines a generic BACnet IP floating-output block that creates its own ports instead of
' inheriting them. Both constructors call the private CreatePorts, which adds three number inputs
' and three number outputs. It wires every output and the Position input to depend on the Number
' input, which is itself configured as dependency-only. Only the parameterless constructor then
' sets boolean formats on the Open and Close outputs and a width of 156. Two query functions
' report whether the Position and Priority inputs are physically connected, and GetPrimeBlockType
' names BacnetIPFloatingOutput as the matching concrete block.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports System.Drawing
Imports System.Runtime.Serialization

Namespace Shapes.Blocks.IP
    <SinglePlatformRequirement("IP.Bacnet"), ContextualHelpAttribute(ContextualHelpId.GenericBacnetIPFloatingOutput), Serializable()>
    Public Class GenericBacnetIPFloatingOutput
        Inherits Block
        Implements IGenericBlock

        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                ' The name is the resource type's display name with a "Generic " prefix, so it
                ' follows whatever that resource type displays.
                Return "Generic " & ResourceManager.GetResourceDisplayName(GetType(BacnetFloatingOutputResource))
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As Image
            Return GetBlockImage(NameOf(FloatingOutput))
        End Function

        Public Overrides ReadOnly Property Category As BlockCategory
            Get
                Return BlockCategory.Output
            End Get
        End Property

        'Even though changing these ports with show conflicts, we do not want the ports accessible
        'since they should be mapped automatically by GPL.
        <System.ComponentModel.Browsable(False)>
        Public ReadOnly Property NumberInput As InputPort
            Get
                Return CType(Me.InputPorts.Item("Number"), InputPort)
            End Get
        End Property

        <System.ComponentModel.Browsable(False)>
        Public ReadOnly Property PositionInput As InputPort
            Get
                Return CType(Me.InputPorts.Item("Position"), InputPort)
            End Get
        End Property

        <System.ComponentModel.Browsable(False)>
        Public ReadOnly Property PriorityInput As InputPort
            Get
                Return CType(Me.InputPorts.Item("Priority"), InputPort)
            End Get
        End Property

        <System.ComponentModel.Browsable(False)>
        Public ReadOnly Property PositionOutput As OutputPort
            Get
                ' An input and an output are both named "Position"; they live in separate
                ' collections, so each accessor resolves to its own port.
                Return CType(Me.OutputPorts.Item("Position"), OutputPort)
            End Get
        End Property

        <System.ComponentModel.Browsable(False)>
        Public ReadOnly Property OpenStateOutput As OutputPort
            Get
                Return CType(Me.OutputPorts.Item("Open"), OutputPort)
            End Get
        End Property

        <System.ComponentModel.Browsable(False)>
        Public ReadOnly Property CloseStateOutput As OutputPort
            Get
                Return CType(Me.OutputPorts.Item("Close"), OutputPort)
            End Get
        End Property

        Public Sub New()
            MyBase.New()

            CreatePorts()

            OpenStateOutput.Format = New BooleanFormat
            CloseStateOutput.Format = New BooleanFormat

            Me.Width = 156
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
            ' Ports are rebuilt here as well, so a deserialized block has the same port set; the
            ' boolean formats and the width from the parameterless constructor are not reassigned
            ' on this path.
            Me.CreatePorts()
        End Sub

        Private Sub CreatePorts()

            'Create input ports
            MyBase.InputPorts.Add(New InputPort(Me, "Number", PortType.Number, True, 1))
            MyBase.InputPorts.Add(New InputPort(Me, "Position", PortType.Number, False, 3))
            MyBase.InputPorts.Add(New InputPort(Me, "Priority", PortType.Number, False, 2))

            ' Create output ports
            MyBase.OutputPorts.Add(New OutputPort(Me, "Position", PortType.Number, False))
            MyBase.OutputPorts.Add(New OutputPort(Me, "Close", PortType.Number, False))
            MyBase.OutputPorts.Add(New OutputPort(Me, "Open", PortType.Number, False))

            ' Set the dependencies
            CType(Me.NumberInput.Configuration, InputPortConfiguration).DependencyOnly = True
            ' The Number input is marked dependency-only with an offset value of -1, and the other
            ' ports below list it as their dependency.
            CType(Me.NumberInput.Configuration, InputPortConfiguration).DependencyOffsetValue = -1

            ' Set the controller request and dependencies
            Me.PositionInput.Configuration.InputDependencies.Add(NumberInput)

            ' Priority gets a default of 16 and registers the Position input as its conditional
            ' linked port; it is also set to start hidden below.
            Me.PriorityInput.DefaultValue = New DefaultValueInfo(16)
            Me.PriorityInput.DefaultValue.ConditionalLinkedPorts.Add(Me.PositionInput)

            ' Set the dependencies
            For Each port In Me.OutputPorts
                ' Every output added before this loop picks up the Number dependency; an output
                ' added after the loop would not.
                CType(port, OutputPort).Configuration.InputDependencies.Add(Me.NumberInput)
            Next
            Me.PositionOutput.SetIsPrimary(True)

            ' Set default invisible ports
            PriorityInput.Visible = False

        End Sub

        Public Function IsPositionInputConnected() As Boolean
            Return Me.PositionInput.IsConnectedPhysically
        End Function

        Public Function IsPriorityConnected() As Boolean
            Return Me.PriorityInput.IsConnectedPhysically
        End Function

        Public Overrides Function Clone() As Shape
            Dim newShape As New GenericBacnetIPFloatingOutput
            Me.CopyShapeProperties(newShape)
            Return newShape
        End Function

        Public Overridable Function GetPrimeBlockType() As Type Implements IGenericBlock.GetPrimeBlockType
            Return GetType(BacnetIPFloatingOutput)
        End Function

    End Class
End Namespace
