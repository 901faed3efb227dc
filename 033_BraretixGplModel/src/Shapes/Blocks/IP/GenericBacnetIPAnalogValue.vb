' Extends a generic BACnet IP value block with a hidden alarm-setpoint input. The base class
' drives port creation through the overridable CreatePorts. This class lets the base build its
' ports first, then appends the AlarmSetpoint number input, makes it depend on the inherited
' NumberInput and hides it. Clone rebuilds an instance through the parameterless constructor and
' copies shape properties onto it, and GetPrimeBlockType names BacnetIPAnalogValue as the matching
' concrete block.
Imports Braretix.Gpl.Model.Configuration
Imports System.Drawing
Imports System.Runtime.Serialization

Namespace Shapes.Blocks.IP
    <SinglePlatformRequirement("IP.Bacnet"), ContextualHelpAttribute(ContextualHelpId.GenericBacnetIPAnalogValue), Serializable()>
    Public Class GenericBacnetIPAnalogValue
        Inherits GenericBacnetIPValueObject

        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                Return "Generic Analog Value"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As Image
            Return GetBlockImage(NameOf(Network.Data.Bacnet.AnalogValue))
        End Function

        'Even though changing these ports with show conflicts, we do not want the ports accessible
        'since they should be mapped automatically by GPL.
        <ComponentModel.Browsable(False)>
        Public ReadOnly Property AlarmSetpointInput As InputPort
            Get
                ' The port is looked up by name, so this string must match the name used when
                ' CreateAlarmInputPorts adds the port.
                Return CType(Me.InputPorts.Item("AlarmSetpoint"), InputPort)
            End Get
        End Property

        Public Sub New()
            MyBase.New()

            ' Has to be blank constructor
            ' Serialization issues otherwise

        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
            ' Has to be custom constructor
            ' Serialization issues otherwise
        End Sub

        Protected Overrides Sub CreatePorts()
            ' The base ports come first because the alarm input added next is made dependent on
            ' NumberInput, which the base creates.
            MyBase.CreatePorts()

            CreateAlarmInputPorts()
        End Sub

        Protected Overridable Sub CreateAlarmInputPorts()

            MyBase.InputPorts.Add(New InputPort(Me, "AlarmSetpoint", PortType.Number, False, 1))
            Me.AlarmSetpointInput.Configuration.InputDependencies.Add(NumberInput)
            Me.AlarmSetpointInput.Visible = False

        End Sub

        Public Overrides Function Clone() As Shape
            Dim newShape As New GenericBacnetIPAnalogValue
            Me.CopyShapeProperties(newShape)
            Return newShape
        End Function

        Public Overrides Function GetPrimeBlockType() As Type
            Return GetType(BacnetIPAnalogValue)
        End Function

    End Class
End Namespace
