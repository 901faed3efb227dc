' Defines an actuator block backed by an actuator resource picked through Index, with four numeric
' inputs and five numeric outputs. It also serves as a network variable point. GetAllPoints picks
' the connected damper ports, and the other interface methods give each such port a name, type,
' network variable and default value by checking which port it is. Only the damper command input,
' the damper command output and the damper feedback output take part in that mapping; the other
' ports fall through to defaults or Nothing.
Imports System.Runtime.Serialization
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Design
Imports Braretix.Gpl.Model.Configuration.ShortStack

Namespace Shapes.Blocks.ShortStack
<Serializable(), SinglePlatformRequirement("ShortStack"), _
 SinglePlatformRequirement("Template:VavActuator"), _
 ContextualHelp(1179)>
Public Class ShortStackInternalActuator
    Inherits CollapsibleBlock
    Implements ISelfResourceManageable
    Implements ILimitedResource
    Implements INetworkVariablePointWithDefaultValue

#Region "Properties"

    ''' <summary>
    ''' Backs ResourceManagementEnabled; marked NonSerialized, so it is not stored with the block.
    ''' </summary>
    <NonSerialized()> Private m_ResourceManagementEnabled As Boolean = True

    Public Overrides ReadOnly Property ProgrammaticName As String
        Get
            Return "Internal Actuator"
        End Get
    End Property

    Protected Overrides Function InternalGetImage() As Image
        Return Shape.GetBlockImage("DamperControl")
    End Function

    Public Overrides ReadOnly Property Category() As BlockCategory
        Get
            Return BlockCategory.VAV
        End Get
    End Property

    Private Property ResourceManagementEnabled As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
        Get
            Return m_ResourceManagementEnabled
        End Get
        Set(value As Boolean)
            m_ResourceManagementEnabled = value
        End Set
    End Property

    ''' <summary>
    ''' Added by CreateProperties with the same resource type that ResourceType reports. The two
    ''' must stay in step, since GetNetworkVariable casts the resource to that type.
    ''' </summary>
    Public ReadOnly Property IndexProperty As LimitedResourceProperty Implements ILimitedResource.IndexProperty
        Get
            Return CType(Me.Properties("Index"), LimitedResourceProperty)
        End Get
    End Property

    <DCDescription("ShortStackInternalActuator_Index_DescriptionAttribute"),
    DCCategory("General_CategoryAttribute_Design")>
    Public Property Index As Integer Implements ILimitedResource.Index
        Get
            Return Me.IndexProperty.Value
        End Get
        Set(ByVal Value As Integer)
            Me.IndexProperty.Value = Value
        End Set
    End Property

    <Browsable(False)>
    Public ReadOnly Property ResourceType() As Type Implements ILimitedResource.ResourceType
        Get
            Return GetType(ShortStackVavActuatorResource)
        End Get
    End Property
#End Region


#Region "Inputs/Outputs"
    ''' <summary>
    ''' The input and output collections each hold a port named "DamperCmd", so DamperCmdInput and
    ''' DamperCmdOutput are different ports.
    ''' </summary>
    <Browsable(False)>
    Public ReadOnly Property DamperCmdInput As InputPort
        Get
            Return Me.InputPorts("DamperCmd")
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property SpeedInput As InputPort
        Get
            Return Me.InputPorts("Speed")
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property DirectionInput As InputPort
        Get
            Return Me.InputPorts("Direction")
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property InitializeInput As InputPort
        Get
            Return Me.InputPorts("Initialize")
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property DamperFeedbackOutput As OutputPort
        Get
            Return Me.OutputPorts("DamperFeedback")
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property DamperCmdOutput As OutputPort
        Get
            Return Me.OutputPorts("DamperCmd")
        End Get
    End Property


    <Browsable(False)>
    Public ReadOnly Property OpeningOutput As OutputPort
        Get
            Return Me.OutputPorts("Opening")
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property ClosingOutput As OutputPort
        Get
            Return Me.OutputPorts("Closing")
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property PriorityOutput As OutputPort
        Get
            Return Me.OutputPorts("Priority")
        End Get
    End Property
#End Region

    Public Sub New()
        MyBase.New()
        CreatePorts()
        ' Formats are assigned only for new blocks; the deserialization constructor does not
        ' assign them.
        MyBase.Width = 156
        ' Both damper outputs report percent units and Opening and Closing show as booleans.
        ' Priority uses a named enumeration format looked up from the shared manager.
        Me.DamperFeedbackOutput.Format = New EngineeringUnitsFormat(Braretix.Network.Data.Units.EngineeringUnits.NV_UNITS_PERCENT_S)
        Me.DamperCmdOutput.Format = New EngineeringUnitsFormat(Braretix.Network.Data.Units.EngineeringUnits.NV_UNITS_PERCENT_S)

        Me.OpeningOutput.Format = New BooleanFormat()
        Me.ClosingOutput.Format = New BooleanFormat()
        Me.PriorityOutput.Format = CustomEnumerations.GeneralEnumerationManager.Instance.GetEnumerationFormat("ShortStack.Controllers.Priority")
    End Sub


    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
        CreatePorts()
    End Sub

    ''' <summary>
    ''' The accessors find ports by these names, and the point methods below compare ports against
    ''' those accessors, so a renamed port drops out of the network variable mapping.
    ''' </summary>
    Private Sub CreatePorts()
        'INPUTS
        Me.InputPorts.Add(New InputPort(Me, "DamperCmd", PortType.Numeric, False, 2))
        Me.InputPorts.Add(New InputPort(Me, "Speed", PortType.Numeric, False, 3))
        Me.InputPorts.Add(New InputPort(Me, "Direction", PortType.Numeric, False, 4))
        Me.InputPorts.Add(New InputPort(Me, "Initialize", PortType.Numeric, False, 5))

        'OUTPUTS
        Me.OutputPorts.Add(New OutputPort(Me, "DamperCmd", PortType.Numeric, False))
        Me.OutputPorts.Add(New OutputPort(Me, "DamperFeedback", PortType.Numeric, False))
        Me.OutputPorts.Add(New OutputPort(Me, "Opening", PortType.Numeric, False))
        Me.OutputPorts.Add(New OutputPort(Me, "Closing", PortType.Numeric, False))
        Me.OutputPorts.Add(New OutputPort(Me, "Priority", PortType.Numeric, False))

        ' Primary output
        Me.DamperFeedbackOutput.SetIsPrimary(True)
        ' Hidden ports
        Me.SpeedInput.Visible = False
        Me.InitializeInput.Visible = False
        Me.PriorityOutput.Visible = False
    End Sub

    Protected Overloads Overrides Sub CreateProperties()
        Me.Properties.Add(New LimitedResourceProperty("Index", GetType(ShortStackVavActuatorResource)))
    End Sub
    ''' <summary>
    ''' Ports and formats come from the default constructor before CopyShapeProperties is applied.
    ''' </summary>
    Public Overloads Overrides Function Clone() As Shape
        Dim blk As New ShortStackInternalActuator()
        CopyShapeProperties(blk)
        Return blk
    End Function

    ''' <summary>
    ''' Only physically connected ports are reported, at most three. Example: with only the damper
    ''' feedback output wired, the list holds just that port; with nothing wired it is empty. Speed,
    ''' Direction, Initialize, Opening, Closing and Priority are never reported.
    ''' </summary>
    Private Function GetAllPointsList() As List(Of IPort) Implements INetworkVariablePoint.GetAllPoints
        Dim result As New List(Of IPort)

        If Me.DamperCmdInput.IsConnectedPhysically() Then
            result.Add(Me.DamperCmdInput)
        End If

        If Me.DamperCmdOutput.IsConnectedPhysically() Then
            result.Add(Me.DamperCmdOutput)
        End If

        If Me.DamperFeedbackOutput.IsConnectedPhysically() Then
            result.Add(Me.DamperFeedbackOutput)
        End If


        Return result
    End Function


    ''' <summary>
    ''' The command input and the feedback output get fixed point names. Every other port, including
    ''' the command output, falls back to its display name.
    ''' </summary>
    Private Function GetPointName(port As IPort) As String Implements INetworkVariablePoint.GetPointName
        Select Case True
            Case port Is Me.DamperCmdInput
                Return "DamperCmdOvr"
            Case port Is Me.DamperFeedbackOutput
                Return "DamperPos"
            Case Else
                Return port.DisplayName
        End Select
    End Function


    ''' <summary>
    ''' No port is given a field name.
    ''' </summary>
    Private Function GetFieldName(port As IPort) As String Implements INetworkVariablePoint.GetFieldName
        Return String.Empty
    End Function


    ''' <summary>
    ''' Every port reports the same fixed type, whatever its format.
    ''' </summary>
    Private Function GetPointType(port As IPort) As Braretix.Network.Data.Lon.TypeFormatInfo Implements INetworkVariablePoint.GetPointType
        Return New Braretix.Network.Data.Lon.TypeFormatInfo("SNVT_lev_percent")
    End Function

    ''' <summary>
    ''' For the three damper ports, Index must hold a resource, since each branch calls into the
    ''' cast resource. Any other port yields Nothing without touching the resource.
    ''' </summary>
    Private Function GetNetworkVariable(port As IPort) As Braretix.Network.Data.Lon.INetworkVariable Implements INetworkVariablePoint.GetNetworkVariable
        Dim networkVariable As Braretix.Network.Data.Lon.INetworkVariable = Nothing
        Select Case True
            Case port Is Me.DamperCmdInput
                networkVariable = CType(Me.IndexProperty.Resource, ShortStackVavActuatorResource).GetControlNetworkVariable()
            Case port Is Me.DamperCmdOutput
                networkVariable = CType(Me.IndexProperty.Resource, ShortStackVavActuatorResource).GetCommandNetworkVariable()
            Case port Is Me.DamperFeedbackOutput
                networkVariable = CType(Me.IndexProperty.Resource, ShortStackVavActuatorResource).GetPositionNetworkVariable()
        End Select
        Return networkVariable
    End Function

    ''' <summary>
    ''' Only the damper command input has a default; every other port gets an empty string.
    ''' </summary>
    Public Function GetPointDefaultValue(port As IPort) As String Implements INetworkVariablePointWithDefaultValue.GetPointDefaultValue
        Select Case True
            Case port Is Me.DamperCmdInput
                Return "163.835"
            Case Else
                Return String.Empty
        End Select

    End Function
End Class
End Namespace
