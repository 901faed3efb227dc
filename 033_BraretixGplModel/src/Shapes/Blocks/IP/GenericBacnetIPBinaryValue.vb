' Extends a generic BACnet IP value block into a binary variant with alarm, reset and counter
' ports. Port creation goes through the overridable CreatePorts: the base ports are built first,
' then three optional number inputs and two number outputs are added. Each of them is made
' dependent on the inherited NumberInput and hidden. The parameterless constructor then formats
' the main output as boolean and the elapsed-time output in seconds. OnPortFormatChanged makes any
' enum format on the main output look up members by index.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Network.Data.Units
Imports Braretix.Gpl.Model.CustomEnumerations
Imports System.Drawing
Imports System.Runtime.Serialization

Namespace Shapes.Blocks.IP
    <SinglePlatformRequirement("IP.Bacnet"), ContextualHelpAttribute(ContextualHelpId.GenericBacnetIPBinaryValue), Serializable()>
    Public Class GenericBacnetIPBinaryValue
        Inherits GenericBacnetIPValueObject

        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                Return "Generic Binary Value"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As Image
            Return GetBlockImage(NameOf(Network.Data.Bacnet.BinaryValue))
        End Function

#Region "Document Definition"

        'Even though changing these ports with show conflicts, we do not want the ports accessible
        'since they should be mapped automatically by GPL.
        <ComponentModel.Browsable(False)>
        Public ReadOnly Property AlarmValueInput As InputPort
            Get
                Return CType(Me.InputPorts.Item("AlarmValue"), InputPort)
            End Get
        End Property

        <ComponentModel.Browsable(False)>
        Public ReadOnly Property ResetElapsedActiveTimeInput As InputPort
            Get
                Return CType(Me.InputPorts.Item("ResetElapsedActiveTime"), InputPort)
            End Get
        End Property

        <ComponentModel.Browsable(False)>
        Public ReadOnly Property ResetChangeOfStateCountInput As InputPort
            Get
                Return CType(Me.InputPorts.Item("ResetChangeOfStateCount"), InputPort)
            End Get
        End Property

        <System.ComponentModel.Browsable(False)>
        Public ReadOnly Property ElapsedActiveTimeOutput As OutputPort
            Get
                Return CType(Me.OutputPorts.Item("ElapsedActiveTime"), OutputPort)
            End Get
        End Property

        <System.ComponentModel.Browsable(False)>
        Public ReadOnly Property ChangeOfStateCountOutput As OutputPort
            Get
                Return CType(Me.OutputPorts.Item("ChangeOfStateCount"), OutputPort)
            End Get
        End Property

        Public Sub New()
            MyBase.New()
            ' These lookups run right after MyBase.New and find ports that CreatePorts adds, so
            ' base construction has to have created the ports by this point; the deserialization
            ' constructor does not assign these formats.
            Me.OutputOutput.Format = New BooleanFormat
            Me.ElapsedActiveTimeOutput.Format = New EngineeringUnitsFormat(UnitsManager.GetUnit(EngineeringUnits.Second))
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        Protected Overrides Sub CreatePorts()
            ' The base ports must exist first, since every port added here is made dependent on
            ' NumberInput.
            MyBase.CreatePorts()

            ' Add optional ports
            MyBase.InputPorts.Add(New InputPort(Me, "AlarmValue", PortType.Number, False, 5))
            MyBase.InputPorts.Add(New InputPort(Me, "ResetElapsedActiveTime", PortType.Number, False, 6))
            MyBase.InputPorts.Add(New InputPort(Me, "ResetChangeOfStateCount", PortType.Number, False, 7))

            ' Add output ports
            MyBase.OutputPorts.Add(New OutputPort(Me, "ElapsedActiveTime", PortType.Number))
            MyBase.OutputPorts.Add(New OutputPort(Me, "ChangeOfStateCount", PortType.Number))

            ' The accessor properties find ports by name, so they only work after the Add calls
            ' above, and the names in both places must stay identical.
            Me.AlarmValueInput.Configuration.InputDependencies.Add(Me.NumberInput)
            Me.ResetElapsedActiveTimeInput.Configuration.InputDependencies.Add(Me.NumberInput)
            Me.ResetChangeOfStateCountInput.Configuration.InputDependencies.Add(Me.NumberInput)

            Me.ElapsedActiveTimeOutput.Configuration.InputDependencies.Add(Me.NumberInput)
            Me.ChangeOfStateCountOutput.Configuration.InputDependencies.Add(Me.NumberInput)

            Me.AlarmValueInput.Visible = False
            Me.ResetElapsedActiveTimeInput.Visible = False
            Me.ResetChangeOfStateCountInput.Visible = False
            Me.ElapsedActiveTimeOutput.Visible = False
            Me.ChangeOfStateCountOutput.Visible = False
        End Sub

        Public Overrides Function Clone() As Shape
            ' Cloning goes through the parameterless constructor, so the copy gets fresh ports and
            ' the boolean and seconds formats before CopyShapeProperties transfers this block's
            ' properties.
            Dim newShape As New GenericBacnetIPBinaryValue
            Me.CopyShapeProperties(newShape)
            Return newShape
        End Function

        Protected Overrides Sub OnPortFormatChanged(e As PortFormatChangedEventArgs)
            MyBase.OnPortFormatChanged(e)
            ' Only format changes on the main output are handled. Whenever that output receives an
            ' EnumFormat, its lookup is switched to member index, so numeric values select enum
            ' members by position. Formats of other types, such as the BooleanFormat set in the
            ' constructor, are left as they are.
            If e.Port Is Me.OutputOutput AndAlso
               TypeOf (Me.OutputOutput.Format) Is EnumFormat Then
                CType(Me.OutputOutput.Format, EnumFormat).LookupMethod = EnumLookupMethod.ByMemberIndex
            End If
        End Sub

        Public Overrides Function GetPrimeBlockType() As System.Type
            Return GetType(BacnetIPBinaryValue)
        End Function
#End Region

    End Class
End Namespace
