' Defines a ShortStack-only block that has twelve Numeric output ports and no inputs. Both
' constructors call CreatePorts, which adds the ports and then hides all but ScanTime and
' SubnetNodeId. The port accessors find each port in OutputPorts by its name string. The default
' constructor sets the millisecond format on ScanTime only after CreatePorts has run. Clone goes
' through that same default constructor.
#Region " Imports "

Imports Braretix.Gpl.Model.Formats
Imports Braretix.Gpl.Model.Shapes.Blocks

#End Region ' Imports

Namespace Shapes.Blocks.ShortStack

	''' <summary>
	''' This block only exposes device counters and status as outputs. It has no inputs and no
	''' resource.
	''' </summary>
	<Serializable, SinglePlatformRequirement("ShortStack"), ContextualHelp(1125)>
	Public Class ShortStackDeviceInfo
		Inherits CollapsibleBlock

		''' <summary>
		''' The name is a fixed literal. The multi-sensor block in this document asks the resource
		''' manager for its name instead.
		''' </summary>
		Public Overrides ReadOnly Property ProgrammaticName As String
			Get
				Return "Device Info"
			End Get
		End Property
		Protected Overrides Function InternalGetImage() As Image
			Return Shape.GetBlockImage("DeviceInfo")
		End Function

		Public Overrides ReadOnly Property Category As BlockCategory
			Get
				Return Gpl.Model.Shapes.Blocks.BlockCategory.General
			End Get
		End Property

		''' <summary>
		''' Browsable(False) keeps each port accessor out of the property grid. Each accessor casts
		''' whatever OutputPorts holds under its key to OutputPort.
		''' </summary>
		<ComponentModel.Browsable(False)>
		Public ReadOnly Property InternalVariablesQuantityOutput As OutputPort
			Get
				' Port names must match those added in CreatePorts.
				Return CType(OutputPorts("InternalVariablesQty"), OutputPort)
			End Get
		End Property

		<ComponentModel.Browsable(False)>
		Public ReadOnly Property BooleanValueQuantityOutput As OutputPort
			Get
				Return CType(OutputPorts("BooleanValueQty"), OutputPort)
			End Get
		End Property

		<ComponentModel.Browsable(False)>
		Public ReadOnly Property EnumValueQuantityOutput As OutputPort
			Get
				Return CType(OutputPorts("EnumValueQty"), OutputPort)
			End Get
		End Property

		<ComponentModel.Browsable(False)>
		Public ReadOnly Property NumericValueQuantityOutput As OutputPort
			Get
				Return CType(OutputPorts("NumericValueQty"), OutputPort)
			End Get
		End Property

		<ComponentModel.Browsable(False)>
		Public ReadOnly Property BooleanConstantQuantityOutput As OutputPort
			Get
				Return CType(OutputPorts("BooleanConstantQty"), OutputPort)
			End Get
		End Property

		<ComponentModel.Browsable(False)>
		Public ReadOnly Property EnumConstantQuantityOutput As OutputPort
			Get
				Return CType(OutputPorts("EnumConstantQty"), OutputPort)
			End Get
		End Property

		<ComponentModel.Browsable(False)>
		Public ReadOnly Property NumericConstantQuantityOutput As OutputPort
			Get
				Return CType(OutputPorts("NumericConstantQty"), OutputPort)
			End Get
		End Property

		<ComponentModel.Browsable(False)>
		Public ReadOnly Property PidLoopQuantityOutput As OutputPort
			Get
				Return CType(OutputPorts("PidLoopQty"), OutputPort)
			End Get
		End Property

		<ComponentModel.Browsable(False)>
		Public ReadOnly Property OutputQuantityOutput As OutputPort
			Get
				Return CType(OutputPorts("OutputQty"), OutputPort)
			End Get
		End Property

		<ComponentModel.Browsable(False)>
		Public ReadOnly Property InputQuantityOutput As OutputPort
			Get
				Return CType(OutputPorts("InputQty"), OutputPort)
			End Get
		End Property

		<ComponentModel.Browsable(False)>
		Public ReadOnly Property ScanTimeOutput As OutputPort
			Get
				Return CType(OutputPorts("ScanTime"), OutputPort)
			End Get
		End Property

		<ComponentModel.Browsable(False)>
		Public ReadOnly Property SubnetNodeIdOutput As OutputPort
			Get
				Return CType(OutputPorts("SubnetNodeId"), OutputPort)
			End Get
		End Property

		Public Sub New()
			MyBase.New()

			' Only this constructor sets Width. The deserialization constructor does not touch it.
			Me.Width = 228
			' CreatePorts has to run before the format line below. ScanTimeOutput finds the port
			' by name, and the port is not in OutputPorts until this call.
			Me.CreatePorts()

			' Formats
			Me.ScanTimeOutput.Format = New EngineeringUnitsFormat(Network.Data.Units.EngineeringUnits.Milliseconds)

		End Sub


		Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
			MyBase.New(info, context)

			' Ports are rebuilt on load without the ScanTime format, which is set only by the
			' default constructor.
			Me.CreatePorts()

		End Sub

		''' <summary>
		''' Adds the twelve outputs, all Numeric, and only then hides ten of them, because the
		''' hiding calls need the ports to be in the collection already. Only ScanTime and
		''' SubnetNodeId are left visible.
		''' </summary>
		Private Sub CreatePorts()
			' Output Ports
			OutputPorts.Add(New OutputPort(Me, "InternalVariablesQty", PortType.Numeric))
			OutputPorts.Add(New OutputPort(Me, "NumericValueQty", PortType.Numeric))
			OutputPorts.Add(New OutputPort(Me, "BooleanValueQty", PortType.Numeric))
			OutputPorts.Add(New OutputPort(Me, "EnumValueQty", PortType.Numeric))

			OutputPorts.Add(New OutputPort(Me, "NumericConstantQty", PortType.Numeric))
			OutputPorts.Add(New OutputPort(Me, "BooleanConstantQty", PortType.Numeric))
			OutputPorts.Add(New OutputPort(Me, "EnumConstantQty", PortType.Numeric))
			OutputPorts.Add(New OutputPort(Me, "PidLoopQty", PortType.Numeric))
			OutputPorts.Add(New OutputPort(Me, "OutputQty", PortType.Numeric))
			OutputPorts.Add(New OutputPort(Me, "InputQty", PortType.Numeric))
			OutputPorts.Add(New OutputPort(Me, "ScanTime", PortType.Numeric))
			OutputPorts.Add(New OutputPort(Me, "SubnetNodeId", PortType.Numeric))

			' Invisible ports
			Me.InternalVariablesQuantityOutput.Visible = False
			Me.BooleanValueQuantityOutput.Visible = False
			Me.EnumValueQuantityOutput.Visible = False
			Me.NumericValueQuantityOutput.Visible = False
			Me.BooleanConstantQuantityOutput.Visible = False
			Me.EnumConstantQuantityOutput.Visible = False
			Me.NumericConstantQuantityOutput.Visible = False
			Me.PidLoopQuantityOutput.Visible = False
			Me.OutputQuantityOutput.Visible = False
			Me.InputQuantityOutput.Visible = False

		End Sub


		''' <summary>
		''' The clone is built with the default constructor. So it already has width 228 and the
		''' millisecond ScanTime format before CopyShapeProperties runs, even if this block came
		''' from deserialization.
		''' </summary>
		Public Overrides Function Clone() As Shape
			' Clone builds a fresh block and copies the shape properties onto it.
			Dim clonedShape As New ShortStackDeviceInfo()
			CopyShapeProperties(clonedShape)

			Return clonedShape
		End Function

	End Class

End Namespace
