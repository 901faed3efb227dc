Imports System.ComponentModel
Imports System.Linq
Imports System.Runtime.CompilerServices
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Info
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Basic
Imports Braretix.Gpl.Model.Configuration.Pro
Imports Braretix.Gpl.Model.Configuration.Pro2
Imports Braretix.Gpl.Model.Configuration.NeuronChip
Imports Braretix.Network.Data
Imports System
Imports System.Xml.Linq
Imports System.Drawing
Imports System.Diagnostics
Imports System.Net.Sockets

Namespace Shapes.Blocks
    '''<summary>
    ''' This class allows to run two Pids either in parallel or sequence.
    ''' Since this represents much more resources than a single Pid, a specific
    ''' class was created. Current two Neuron Chip Pids are combined into one dual pid 
    ''' Resources used by this function block:
    ''' NC Pid: Optimized, only uses one 16-byte NC-Pid for LON-PRO configuration.
    ''' The loops are essentially two reverse acting, proportional control 
    ''' loops (see note below) with rate limits, dead time compensation and 
    ''' adjustable output limits. It remains for the user to fine tune each loop's 
    ''' behavior using PID coefficients when and as needed. And, 
    ''' it remains possible to add additional loop behavior using function blocks 
    ''' and/or embedded code. The user may define a “High” selection to select the 
    ''' setpoint making the greater demand output signal High per block 1; while the 
    ''' Low selection selects the setpoint making the lesser demand Low per block 
    ''' 2. If the loop 1 and 2 output initials converge, the High and Low signals 
    ''' are determined by the relative magnitude of the error or setpoint offset. Note 
    ''' that while the blocks do share a common pool of loop resources (see note 
    ''' below) they receive their own respective PID inputs and process the PID’s 
    ''' mathematically independent of each other. The loops are reverse acting in the 
    ''' sense that slightly simplified PID algorithm has a negative gain constant which 
    ''' makes the sign of the error equal to “setpoint minus process variable”.
    ''' </summary>
    <ContextualHelp(106)>
    <Serializable()>
  <SinglePlatformRequirement("Lon")>
  Public Class DualPid : Inherits Block : Implements ISelfResourceManageable, ILimitedResource

    Public Overrides ReadOnly Property ProgrammaticName() As String
        Get
            ' With a document, the name includes Index + 1. For example, Index 0 gives "Dual Pid
            ' 1". Without a document, the name is "Dual Pid".
            If Document Is Nothing = False Then
                Return "Dual Pid " & (Index + 1)
            End If

            Return "Dual Pid"
        End Get
    End Property

    Protected Overrides Function InternalGetImage() As Image
        Return GetBlockImage("Pid")
    End Function

    Public Overrides ReadOnly Property Category() As BlockCategory
        Get
            Return BlockCategory.General
        End Get
    End Property
    Public ReadOnly Property IndexProperty As LimitedResourceProperty Implements ILimitedResource.IndexProperty
        Get
            Return Me.Properties("Index")
        End Get
    End Property

    ''' <summary>
    ''' The value is stored in the LimitedResourceProperty created in CreateProperties, typed to
    ''' NeuronChipPid.
    ''' </summary>
    Public Property Index As Integer Implements ILimitedResource.Index
        Get
            Return IndexProperty.Value
        End Get
        Set(value As Integer)
            IndexProperty.Value = Value
        End Set
    End Property

    ''' <summary>
    ''' This must name the same type passed to the "Index" LimitedResourceProperty in
    ''' CreateProperties.
    ''' </summary>
    <Browsable(False)>
    Public ReadOnly Property ResourceType() As Type Implements ILimitedResource.ResourceType
        Get
            Return GetType(NeuronChipPid)
        End Get
    End Property


    <NonSerialized()>
    Private m_ResourceManagementEnabled As Boolean = True

    ''' <summary>
    ''' Not serialized; the field initializer resets it to True on every construction path.
    ''' </summary>
    Private Property ResourceManagementEnabled As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
        Get
            Return Me.m_ResourceManagementEnabled
        End Get
        Set(value As Boolean)
            Me.m_ResourceManagementEnabled = value
        End Set
    End Property


    ''' <summary>
    ''' The port accessors look ports up by name, so each name must match CreatePorts exactly.
    ''' </summary>
    <Browsable(False)>
    Public Overridable ReadOnly Property InputInput() As InputPort
        Get
            Return InputPorts("Input")
        End Get
    End Property

    <Browsable(False)>
    Public Overridable ReadOnly Property HighSetpointInput() As InputPort
        Get
            Return InputPorts("HiSetPt")
        End Get
    End Property

    <Browsable(False)>
    Public Overridable ReadOnly Property LowSetpointInput() As InputPort
        Get
            Return InputPorts("LowSetPt")
        End Get
    End Property

    <Browsable(False)>
    Public Overridable ReadOnly Property EnabledInput() As InputPort
        Get
            Return InputPorts("Enabled")
        End Get
    End Property

    <Browsable(False)>
    Public Overridable ReadOnly Property LowValueOutput() As OutputPort
        Get
            Return OutputPorts("LowVal")
        End Get
    End Property

    <Browsable(False)>
    Public Overridable ReadOnly Property HighValueOutput() As OutputPort
        Get
            Return OutputPorts("HiVal")
        End Get
    End Property

    Public Sub New()
        ' The class is marked SinglePlatformRequirement("Lon") and draws on the NeuronChipPid
        ' resource through Index.
        CreatePorts()
    End Sub

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
        CreatePorts()
    End Sub


    Protected Overrides Sub CreateProperties()
        ' "Index" is the key read by IndexProperty; renaming one without the other breaks the
        ' lookup.
        Properties.Add(New LimitedResourceProperty("Index", GetType(NeuronChipPid)))
    End Sub


    Private Sub CreatePorts()
        ' Input and HiSetPt pass True; LowSetPt and Enabled pass False. Enabled also takes an
        ' extra True argument.
        InputPorts.Add(New InputPort(Me, "Input", PortType.Numeric, True, 1))
        InputPorts.Add(New InputPort(Me, "HiSetPt", PortType.Numeric, True, 2))
        InputPorts.Add(New InputPort(Me, "LowSetPt", PortType.Numeric, False, 3))
        InputPorts.Add(New InputPort(Me, "Enabled", PortType.Numeric, False, 4, True))

        ' Both outputs are created without the True flag that the other blocks pass.
        OutputPorts.Add(New OutputPort(Me, "HiVal", PortType.Numeric))
        OutputPorts.Add(New OutputPort(Me, "LowVal", PortType.Numeric))

    End Sub

    Public Overrides Function Clone() As Shape
        Dim x As New DualPid()
        CopyShapeProperties(x)
        Return x
    End Function

End Class
End Namespace
