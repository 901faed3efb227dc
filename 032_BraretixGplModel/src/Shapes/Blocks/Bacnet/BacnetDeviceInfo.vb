' Provides a fixed-layout BACnet device information block that exposes nine numeric output ports:
' seven quantity counts, a scan time and a MAC address. Both constructors build the ports through
' CreatePorts, and the typed port properties then look them up by name. The default millisecond
' format for scan time is applied only on fresh construction.
Imports System.ComponentModel
Imports Braretix.Network.Data.Units
Imports Braretix.Gpl.Model.Configuration.Bacnet

Namespace Shapes.Blocks.Bacnet
<Serializable, _
 SinglePlatformRequirement("Bacnet"), _
 ContextualHelp(1139)> _
Public Class BacnetDeviceInfo
	Inherits CollapsibleBlock

#Region "Shape"
	Public Overrides ReadOnly Property ProgrammaticName As String
		Get
			Return "Device Info"
		End Get
	End Property

	Protected Overrides Function InternalGetImage() As Image
		Return GetBlockImage("DeviceInfo")
	End Function

	Public Overrides ReadOnly Property Category As BlockCategory
		Get
			Return BlockCategory.General
		End Get
	End Property
#End Region

#Region "Outputs"
	<Browsable(False)>
	Public ReadOnly Property InternalVariablesQuantityOutput As OutputPort
		Get
			' Each port accessor looks its port up by the name given in CreatePorts, so any rename
			' must be made in both places or the DirectCast receives the wrong item or none.
			Return DirectCast(OutputPorts.Item("InternalVariablesQty"), OutputPort)
		End Get
	End Property

	<Browsable(False)>
	Public ReadOnly Property AnalogValueQuantityOutput As OutputPort
		Get
			Return DirectCast(OutputPorts.Item("AnalogValueQty"), OutputPort)
		End Get
	End Property

	<Browsable(False)>
	Public ReadOnly Property BinaryValueQuantityOutput As OutputPort
		Get
			Return DirectCast(OutputPorts.Item("BinaryValueQty"), OutputPort)
		End Get
	End Property

	<Browsable(False)>
	Public ReadOnly Property MultiStateValueQuantityOutput As OutputPort
		Get
			Return DirectCast(OutputPorts.Item("MultiStateValueQty"), OutputPort)
		End Get
	End Property

	<Browsable(False)>
	Public ReadOnly Property PidLoopQuantityOutput As OutputPort
		Get
			Return DirectCast(OutputPorts.Item("PidLoopQty"), OutputPort)
		End Get
	End Property

	<Browsable(False)>
	Public ReadOnly Property OutputQuantityOutput As OutputPort
		Get
			Return DirectCast(OutputPorts.Item("OutputQty"), OutputPort)
		End Get
	End Property

	<Browsable(False)>
	Public ReadOnly Property InputQuantityOutput As OutputPort
		Get
			Return DirectCast(OutputPorts.Item("InputQty"), OutputPort)
		End Get
	End Property

	<Browsable(False)>
	Public ReadOnly Property ScanTimeOutput As OutputPort
		Get
			Return DirectCast(OutputPorts.Item("ScanTime"), OutputPort)
		End Get
	End Property

	<Browsable(False)>
	Public ReadOnly Property MacAddressOutput As OutputPort
		Get
			Return DirectCast(OutputPorts.Item("MacAddress"), OutputPort)
		End Get
	End Property
#End Region

	Public Sub New()

		Width = 228
		' The ports must exist before the next statement, because ScanTimeOutput finds its port by
		' name in OutputPorts.
		CreatePorts()

		'Set dynamic default formatting.
		ScanTimeOutput.Format = New EngineeringUnitsFormat(EngineeringUnits.Millisecond)

	End Sub

	Protected Sub New(ByVal info As Runtime.Serialization.SerializationInfo, ByVal context As Runtime.Serialization.StreamingContext)

		' The base class restores the serialized shape data first, and then the fixed ports are
		' rebuilt. Unlike the parameterless constructor, this path does not set the millisecond
		' format on ScanTime.
		MyBase.New(info, context)

		CreatePorts()

	End Sub

	''' <summary>
	''' Adds all nine ports, in a fixed order, as numeric outputs.
	''' </summary>
	Private Sub CreatePorts()
        OutputPorts.Add(New OutputPort(Me, "InternalVariablesQty", PortType.Numeric))
        OutputPorts.Add(New OutputPort(Me, "AnalogValueQty", PortType.Numeric))
        OutputPorts.Add(New OutputPort(Me, "BinaryValueQty", PortType.Numeric))
        OutputPorts.Add(New OutputPort(Me, "MultiStateValueQty", PortType.Numeric))
        OutputPorts.Add(New OutputPort(Me, "PidLoopQty", PortType.Numeric))
        OutputPorts.Add(New OutputPort(Me, "OutputQty", PortType.Numeric))
        OutputPorts.Add(New OutputPort(Me, "InputQty", PortType.Numeric))
        OutputPorts.Add(New OutputPort(Me, "ScanTime", PortType.Numeric))
        OutputPorts.Add(New OutputPort(Me, "MacAddress", PortType.Numeric))

		' Only the seven quantity ports are hidden. ScanTime and MacAddress keep whatever
		' visibility a new OutputPort has.
		InternalVariablesQuantityOutput.Visible = False
		AnalogValueQuantityOutput.Visible = False
		BinaryValueQuantityOutput.Visible = False
		MultiStateValueQuantityOutput.Visible = False
		PidLoopQuantityOutput.Visible = False
		OutputQuantityOutput.Visible = False
		InputQuantityOutput.Visible = False
	End Sub

	Public Overrides Function Clone() As Shape
		' The parameterless constructor gives the clone its own ports and the default ScanTime
		' format, and CopyShapeProperties then copies this block's shape properties onto it.
		Dim clonedInfo = New BacnetDeviceInfo()
		CopyShapeProperties(clonedInfo)
		Return clonedInfo
	End Function
End Class
End Namespace
