' Defines a diagram block for a schedule resource on the "IP.Bacnet" platform. The block has seven
' output ports, and only "CurrentState", "NextState" and "TimeToNextState" are visible. It is
' bound to one limited resource through its "Index" property, which also supplies its display
' name. Both constructors call CreatePorts so the port accessors always resolve. Only the
' parameterless constructor sets the width and the formats. OnPortFormatChanged keeps the formats
' of the current-state and next-state ports equal while the block is in a project and the project
' is not deserializing. A guard flag stops the two ports from updating each other endlessly.
Imports System.Drawing

Namespace Shapes.Blocks.IP
<Serializable, ContextualHelp(606), SinglePlatformRequirement("IP.Bacnet"), SinglePlatformRequirement("Template:Schedule")>
Public Class BacnetIPSchedule

    Inherits Block

    Implements Shapes.Blocks.ILimitedResource
    Implements ISelfResourceManageable

    'Blocks which have specific behavior with the resource manager have this property
    <NonSerialized()>
    Private m_ResourceManagementEnabled As Boolean = True

    ''' <summary>
    ''' Returns the assigned resource's display name when the block is in a document and has a
    ''' resource. Otherwise it returns the generic name of the schedule resource type.
    ''' </summary>
    Public Overrides ReadOnly Property ProgrammaticName As String
        Get
            If (Document IsNot Nothing) AndAlso (IndexProperty.Resource IsNot Nothing) Then
                Return CType(IndexProperty.Resource, Configuration.IP.BacnetIPScheduleResource).GetDefaultNameToDisplay()
            End If
            Return Configuration.ResourceManager.GetResourceDisplayName(GetType(Configuration.IP.BacnetIPScheduleResource)) ' default name to display
        End Get
    End Property

    Protected Overrides Function InternalGetImage() As Image

        ' Shares the "Scheduler" image with the calendar block.
        Return GetBlockImage("Scheduler")
    End Function

    Public Overrides ReadOnly Property Category() As BlockCategory
        Get
            Return BlockCategory.Time
        End Get
    End Property

#Region "Resource manager"

    ''' <summary>
    ''' Proxies the Value of the "Index" property, which must already have been added by
    ''' CreateProperties.
    ''' </summary>
    Public Property Index As Integer Implements Shapes.Blocks.ILimitedResource.Index
        Get
            Return IndexProperty.Value
        End Get
        Set(Value As Integer)
            IndexProperty.Value = Value
        End Set
    End Property


    Public ReadOnly Property IndexProperty As LimitedResourceProperty Implements Shapes.Blocks.ILimitedResource.IndexProperty
        Get
            Return Me.Properties("Index")
        End Get
    End Property

    ''' <summary>
    ''' Overridable, and CreateProperties binds the "Index" property to it. An override changes the
    ''' resource type the block accepts.
    ''' </summary>
    Public Overridable ReadOnly Property ResourceType As Type Implements Shapes.Blocks.ILimitedResource.ResourceType
        Get
            Return GetType(Configuration.IP.BacnetIPScheduleResource)
        End Get
    End Property

    ''' <summary>
    ''' Only visible through ISelfResourceManageable. The backing field is NonSerialized.
    ''' </summary>
    Private Property ResourceManagementEnabled As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
        Get
            Return m_ResourceManagementEnabled
        End Get
        Set(value As Boolean)
            m_ResourceManagementEnabled = value
        End Set
    End Property

#End Region

#Region "Floating Output Ports Compatibility"
    ''' <summary>
    ''' Each accessor resolves its port by the name that CreatePorts gives it. The names must stay
    ''' in step.
    ''' </summary>
    <System.ComponentModel.Browsable(False)>
    Public ReadOnly Property CurrentStateOutput As OutputPort
        Get
            Return CType(OutputPorts("CurrentState"), OutputPort)
        End Get
    End Property

    <System.ComponentModel.Browsable(False)>
    Public ReadOnly Property NextStateOutput As OutputPort
        Get
            Return CType(OutputPorts("NextState"), OutputPort)
        End Get
    End Property

    <System.ComponentModel.Browsable(False)>
    Public ReadOnly Property TimeToNextStateOutput As OutputPort
        Get
            Return CType(OutputPorts("TimeToNextState"), OutputPort)
        End Get
    End Property

    <System.ComponentModel.Browsable(False)>
    Public ReadOnly Property NumberOutput As OutputPort
        Get
            Return CType(OutputPorts("Number"), OutputPort)
        End Get
    End Property

    <System.ComponentModel.Browsable(False)>
    Public ReadOnly Property OutOfServiceOutput As OutputPort
        Get
            Return CType(OutputPorts("OutOfService"), OutputPort)
        End Get
    End Property

    <System.ComponentModel.Browsable(False)>
    Public ReadOnly Property FaultOutput As OutputPort
        Get
            Return CType(OutputPorts("Fault"), OutputPort)
        End Get
    End Property

    <System.ComponentModel.Browsable(False)>
    Public ReadOnly Property ReliabilityOutput As OutputPort
        Get
            Return CType(OutputPorts("Reliability"), OutputPort)
        End Get
    End Property
#End Region

#Region "Constructors"

    Public Sub New()
        ' Ports are created first because every format line below reaches them through the
        ' accessors.
        Me.CreatePorts()
        Me.Width = 156
        ' Current and next state start with the same occupancy enumeration format.
        ' OnPortFormatChanged later keeps them identical.
        Me.CurrentStateOutput.Format = CustomEnumerations.GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Occupancy")
        Me.NextStateOutput.Format = CustomEnumerations.GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Occupancy")
        ' Unlike the calendar block, time to next state is expressed in seconds here.
        Me.TimeToNextStateOutput.Format = New EngineeringUnitsFormat(Network.Data.Units.EngineeringUnits.SECONDS)
        Me.OutOfServiceOutput.Format = New BooleanFormat
        Me.FaultOutput.Format = New BooleanFormat
        ' Reliability is the only port formatted with the reliability enumeration. Out of service
        ' and fault are plain booleans.
        Me.ReliabilityOutput.Format = CustomEnumerations.GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Reliability")
    End Sub

    Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
        ' Re-creates only the ports. Width and port formats are not set on this path.
        Me.CreatePorts()
    End Sub
#End Region

#Region "Init"
    Protected Overrides Sub CreateProperties()
        ' The "Index" property is added before the base properties are created.
        Me.Properties.Add(New LimitedResourceProperty("Index", Me.ResourceType))
        MyBase.CreateProperties()
    End Sub

    Private Sub CreatePorts()

        Me.OutputPorts.Add(New OutputPort(Me, "CurrentState", PortType.Output))
        Me.OutputPorts.Add(New OutputPort(Me, "NextState", PortType.Output))
        Me.OutputPorts.Add(New OutputPort(Me, "TimeToNextState", PortType.Output))
        Me.OutputPorts.Add(New OutputPort(Me, "Number", PortType.Output))
        Me.OutputPorts.Add(New OutputPort(Me, "OutOfService", PortType.Output))
        Me.OutputPorts.Add(New OutputPort(Me, "Fault", PortType.Output))
        Me.OutputPorts.Add(New OutputPort(Me, "Reliability", PortType.Output))

        ' "CurrentState" is the primary output. The four ports after it exist but start hidden.
        Me.CurrentStateOutput.SetIsPrimary(True)
        Me.NumberOutput.Visible = False
        Me.OutOfServiceOutput.Visible = False
        Me.FaultOutput.Visible = False
        Me.ReliabilityOutput.Visible = False
    End Sub
#End Region

#Region "Clone"
    Public Overrides Function Clone() As Shape
        ' The parameterless constructor supplies default ports and formats, and
        ' CopyShapeProperties then overwrites them with this block's values.
        Dim SchedulerShape As New BacnetIPSchedule()
        Me.CopyShapeProperties(SchedulerShape)
        Return SchedulerShape
    End Function
#End Region

    Protected Overrides Sub OnPortFormatChanged(e As PortFormatChangedEventArgs)
        ' The base handler runs first, whatever the synchronization below does.
        MyBase.OnPortFormatChanged(e)
        'when the current state port changes, the nextstate port must be updated too except when block is loaded from XML file
        Static bIsUpdatingNextStateFormat As Boolean = False
        ' The Static flag belongs to each block instance. It is checked together with project
        ' membership, so formats loaded from a file are never overwritten with each other.
        If Not bIsUpdatingNextStateFormat AndAlso Me.IsInsideProject AndAlso Not Me.Project.InDeserializationProcess Then
            ' Example: setting CurrentState to format F re-enters this method for NextState. The
            ' flag is True at that point, so the second call does nothing and NextState keeps F.
            bIsUpdatingNextStateFormat = True
            If e.Port Is Me.CurrentStateOutput Then
                Me.NextStateOutput.Format = e.Port.Format
            ElseIf e.Port Is Me.NextStateOutput Then
                Me.CurrentStateOutput.Format = e.Port.Format
            End If
            ' The flag is cleared again so the next user change is synchronized.
            bIsUpdatingNextStateFormat = False
        End If
    End Sub

End Class
End Namespace
