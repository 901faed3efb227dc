' Defines a diagram block for a calendar resource on the "IP.Bacnet" platform. The block has four
' output ports and is bound to one limited resource through its "Index" property. Both
' constructors call CreatePorts, so the port accessors work on new and deserialized blocks alike.
' Only the parameterless constructor sets the width and the port formats. Clone builds a new block
' through that constructor and then copies this block's shape properties onto it.
Imports System.Drawing

Namespace Shapes.Blocks.IP
<Serializable, ContextualHelp(988), SinglePlatformRequirement("IP.Bacnet"), SinglePlatformRequirement("Template:Calendar")>
Public Class BacnetIPCalendar

    Inherits Block

    Implements Shapes.Blocks.ILimitedResource
    Implements ISelfResourceManageable

    'Blocks which have specific behavior with the resource manager have this property
    <NonSerialized()>
    Private m_ResourceManagementEnabled As Boolean = True

    ''' <summary>
    ''' Uses the assigned resource's own display name only when the block belongs to a document and
    ''' a resource is assigned. Otherwise it falls back to the generic display name of the resource
    ''' type, so an unplaced or unassigned block still has a label.
    ''' </summary>
    Public Overrides ReadOnly Property ProgrammaticName As String
        Get
            If (Document IsNot Nothing) AndAlso (IndexProperty.Resource IsNot Nothing) Then
                Return CType(IndexProperty.Resource, Configuration.IP.BacnetIPCalendarResource).GetDefaultNameToDisplay()
            End If
            Return Configuration.ResourceManager.GetResourceDisplayName(GetType(Configuration.IP.BacnetIPCalendarResource)) ' default name to display
        End Get
    End Property

    Protected Overrides Function InternalGetImage() As Image

        ' This calendar block and the schedule block both draw the "Scheduler" image.
        Return GetBlockImage("Scheduler")
    End Function

    Public Overrides ReadOnly Property Category() As BlockCategory
        Get
            Return BlockCategory.Time
        End Get
    End Property

#Region "Resource manager"

    ''' <summary>
    ''' Reads and writes the Value of the "Index" property. It therefore depends on CreateProperties
    ''' having added that property first.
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
            ' Looks the property up by name in Properties. The key must match the name given in
            ' CreateProperties.
            Return Me.Properties("Index")
        End Get
    End Property

    ''' <summary>
    ''' Overridable, and CreateProperties passes it to the "Index" property. An override changes
    ''' which resource type the block can be bound to.
    ''' </summary>
    Public Overridable ReadOnly Property ResourceType As Type Implements Shapes.Blocks.ILimitedResource.ResourceType
        Get
            Return GetType(Configuration.IP.BacnetIPCalendarResource)
        End Get
    End Property


    ''' <summary>
    ''' Private in the class but reachable through ISelfResourceManageable. The backing field is
    ''' marked NonSerialized, so its value is not written with the block.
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
    ''' Each accessor finds its port by the name that CreatePorts registered. Renaming a port there
    ''' must be matched here.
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
#End Region

#Region "Constructors"
    Public Sub New()
        ' Ports must exist before the format assignments below, because those go through the port
        ' accessors.
        Me.CreatePorts()
        Me.Width = 156
        Me.CurrentStateOutput.Format = New BooleanFormat
        Me.NextStateOutput.Format = New BooleanFormat
        ' Time to next state is expressed in hours on this block.
        Me.TimeToNextStateOutput.Format = New EngineeringUnitsFormat(Network.Data.Units.EngineeringUnits.HOURS)
    End Sub

    Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
        ' This path only re-creates the ports. Unlike the parameterless constructor, it sets
        ' neither Width nor any port format.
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
        ' "Number" exists but stays hidden. "CurrentState" is marked as the primary output.
        Me.NumberOutput.Visible = False
        Me.CurrentStateOutput.SetIsPrimary(True)
    End Sub
#End Region

#Region "Clone"
    Public Overrides Function Clone() As Shape
        ' The parameterless constructor gives the copy fresh ports and default formats before
        ' CopyShapeProperties transfers this block's values onto it.
        Dim SchedulerShape As New BacnetIPCalendar()
        Me.CopyShapeProperties(SchedulerShape)
        Return SchedulerShape
    End Function
#End Region

End Class
End Namespace
