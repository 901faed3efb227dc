Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.Serialization
Imports Braretix.Network.Data.Units


Namespace Shapes.Blocks.IP

    ''' <summary>
    ''' Device information block
    ''' </summary>
    <Serializable()>
    <SinglePlatformRequirement("IP.Bacnet")>
    <ContextualHelp(ContextualHelpId.FbToIp)>
    Public Class IPDeviceInfo
        Inherits CollapsibleBlock

#Region "Properties"
        ''' <summary>
        ''' Return programmatic name (get expression)
        ''' </summary>
        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                ' A fixed name, not taken from a resource as in the notification class block.
                Return "Device Info"
            End Get
        End Property

        ''' <summary>
        ''' Gets the block image.
        ''' </summary>
        Protected Overrides Function InternalGetImage() As Image
            Return Shape.GetBlockImage("DeviceInfo")
        End Function

        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.General
            End Get
        End Property

        ''' <summary>
        ''' Gets the internal variables quantity port
        ''' (Internal variables of type BACNet value/BACnet Notification Class)
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property InternalVariablesQuantityOutput() As OutputPort
            Get
                ' Each getter looks up a port by the name CreatePorts gives it; the names must
                ' stay in step.
                Return Me.OutputPorts("InternalVariablesQty")
            End Get
        End Property

        ''' <summary>
        ''' Gets the quantity of analog values (BACnet Analog Value)
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property AnalogValueQuantityOutput() As OutputPort
            Get
                Return Me.OutputPorts("AnalogValueQty")
            End Get
        End Property

        ''' <summary>
        ''' Gets the quantity of binary values (BACnet Binary Value)
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property BinaryValueQuantityOutput() As OutputPort
            Get
                Return Me.OutputPorts("BinaryValueQty")
            End Get
        End Property

        ''' <summary>
        ''' Gets the quantity of multi state values (BACnet Multi-state Value)
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property MultiStateValueQuantityOutput() As OutputPort
            Get
                Return Me.OutputPorts("MultiStateValueQty")
            End Get
        End Property

        ''' <summary>
        ''' Gets the quantity of PID loops
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property PidLoopQuantityOutput() As OutputPort
            Get
                Return Me.OutputPorts("PidLoopQty")
            End Get
        End Property

        ''' <summary>
        ''' Gets the quantity of outputs
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property OutputQuantityOutput() As OutputPort
            Get
                Return Me.OutputPorts("OutputQty")
            End Get
        End Property

        ''' <summary>
        ''' Gets the quantity of inputs
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property InputQuantityOutput() As OutputPort
            Get
                Return Me.OutputPorts("InputQty")
            End Get
        End Property

        ''' <summary>
        ''' Gets the scan time port
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property ScanTimeOutput() As OutputPort
            Get
                Return Me.OutputPorts("ScanTime")
            End Get
        End Property
#End Region

#Region "Constructor"
        ''' <summary>
        ''' Creates a device info block
        ''' </summary>
        Public Sub New()
            ' Change size
            Me.Width = 120

            ' Ports must exist before ScanTimeOutput is read on the next line.
            Me.CreatePorts()

            ' Scan time is displayed in milliseconds.
            Me.ScanTimeOutput.Format = New EngineeringUnitsFormat(EngineeringUnits.Milliseconds)
        End Sub

        ''' <summary>
        ''' Initializes from serialization
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
            ' Ports are rebuilt after deserialization, so lookups by name work on loaded blocks
            ' too.
            Me.CreatePorts()
        End Sub
#End Region

#Region "Open/close methods"
        ''' <summary>
        ''' Creates new ports
        ''' </summary>
        Private Sub CreatePorts()

            ' All eight ports are always created, hidden or not, so every getter finds its port.
            Me.OutputPorts.Add(New OutputPort(Me, "InternalVariablesQty", PortType.Analog))
            Me.OutputPorts.Add(New OutputPort(Me, "AnalogValueQty", PortType.Analog))
            Me.OutputPorts.Add(New OutputPort(Me, "BinaryValueQty", PortType.Analog))
            Me.OutputPorts.Add(New OutputPort(Me, "MultiStateValueQty", PortType.Analog))
            Me.OutputPorts.Add(New OutputPort(Me, "PidLoopQty", PortType.Analog))
            Me.OutputPorts.Add(New OutputPort(Me, "OutputQty", PortType.Analog))
            Me.OutputPorts.Add(New OutputPort(Me, "InputQty", PortType.Analog))
            Me.OutputPorts.Add(New OutputPort(Me, "ScanTime", PortType.Analog))

            'hide unused ports
            Me.InternalVariablesQuantityOutput.Visible = False
            ' Hidden ports remain in OutputPorts and stay reachable through their getters; only
            ' ScanTime stays visible.
            Me.AnalogValueQuantityOutput.Visible = False
            Me.BinaryValueQuantityOutput.Visible = False
            Me.MultiStateValueQuantityOutput.Visible = False
            Me.PidLoopQuantityOutput.Visible = False
            Me.OutputQuantityOutput.Visible = False
            Me.InputQuantityOutput.Visible = False
        End Sub
#End Region

        ''' <summary>
        ''' Clone shape
        ''' </summary>
        Public Overrides Function Clone() As Shape
            ' The new block gets ScanTime's millisecond format, the width and the hidden quantity
            ' ports from the public constructor before the properties are copied.
            Dim clonedShape As New IPDeviceInfo
            Me.CopyShapeProperties(clonedShape)
            Return clonedShape
        End Function

    End Class

End Namespace
