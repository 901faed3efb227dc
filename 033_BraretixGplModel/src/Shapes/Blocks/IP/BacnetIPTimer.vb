' Defines a timer block on the "IP" platform. The block has three inputs ("Input", "InitValue",
' "Reset") and two outputs ("Output", "Number"), and it is bound to one limited resource through
' its "Index" property. The persistence settings and the extra-information text are read from that
' resource. When no resource is assigned, they fall back to defaults or to the base text. Both
' constructors only call CreatePorts, and IDynamicIOBlock reports that the port set is fixed.
' Clone creates a fresh timer and copies this block's shape properties onto it.
Imports System.Drawing
Imports Braretix.Gpl.Model.Configuration

Namespace Shapes.Blocks.IP
<Serializable, SinglePlatformRequirement("IP"), ContextualHelp(927)>
Public Class BacnetIPTimer

    Inherits Block

    Implements Shapes.Blocks.ILimitedResource, Shapes.Blocks.IPersistentValue
    Implements ISelfResourceManageable
    Implements IDynamicIOBlock

    <NonSerialized()>
    Private m_ResourceManagementEnabled As Boolean = True

    ''' <summary>
    ''' Uses the assigned resource's display name only when the block is in a document and has a
    ''' resource. Otherwise it uses the generic name of the timer resource type.
    ''' </summary>
    Public Overrides ReadOnly Property ProgrammaticName As String
        Get
            If (Document IsNot Nothing) AndAlso (IndexProperty.Resource IsNot Nothing) Then
                Return CType(IndexProperty.Resource, Configuration.IP.BacnetIPTimerResource).GetDefaultNameToDisplay()
            End If
            Return Configuration.ResourceManager.GetResourceDisplayName(GetType(Configuration.IP.BacnetIPTimerResource)) ' default name to display
        End Get
    End Property

    Protected Overrides Function InternalGetImage() As Image

        Return GetBlockImage("Timer")
    End Function

    Public Overrides ReadOnly Property Category() As BlockCategory
        Get
            Return BlockCategory.Time
        End Get
    End Property

#Region "Resource manager"

    ''' <summary>
    ''' Proxies the Value of the "Index" property, which CreateProperties must already have added.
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
    ''' Overridable, and CreateProperties binds the "Index" property to this type. The casts to the
    ''' timer resource elsewhere in the class assume the resource matches it.
    ''' </summary>
    Public Overridable ReadOnly Property ResourceType As Type Implements Shapes.Blocks.ILimitedResource.ResourceType
        Get
            Return GetType(Configuration.IP.BacnetIPTimerResource)
        End Get
    End Property

    ''' <summary>
    ''' Reachable only through ISelfResourceManageable. The backing field is NonSerialized.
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
#Region "Floating Input Ports Compatibility"
    ''' <summary>
    ''' The input accessors are Overridable and find their port by the name that CreatePorts
    ''' registered.
    ''' </summary>
    <System.ComponentModel.Browsable(False)>
    Public Overridable ReadOnly Property InitValueInput As InputPort
        Get
            Return CType(InputPorts("InitValue"), InputPort)
        End Get
    End Property

    <System.ComponentModel.Browsable(False)>
    Public Overridable ReadOnly Property ResetInput As InputPort
        Get
            Return CType(InputPorts("Reset"), InputPort)
        End Get
    End Property

    <System.ComponentModel.Browsable(False)>
    Public Overridable ReadOnly Property InputInput As InputPort
        Get
            Return CType(InputPorts("Input"), InputPort)
        End Get
    End Property
#End Region

#Region "Floating Output Ports Compatibility"
    ''' <summary>
    ''' The output accessors find their port by name. They resolve only once CreatePorts has run.
    ''' </summary>
    <System.ComponentModel.Browsable(False)>
    Public ReadOnly Property OutputOutput As OutputPort
        Get
            Return CType(OutputPorts("Output"), OutputPort)
        End Get
    End Property

    <System.ComponentModel.Browsable(False)>
    Public ReadOnly Property NumberOutput As OutputPort
        Get
            Return CType(OutputPorts("Number"), OutputPort)
        End Get
    End Property
#End Region

#Region "IPersistentValue"
    ''' <summary>
    ''' Yields 0 when no resource is assigned. Otherwise it returns the resource's own persistent
    ''' value index.
    ''' </summary>
    Friend ReadOnly Property PersistentValueIndex As Integer Implements IPersistentValue.PersistentValueIndex
        Get
            If Me.IndexProperty.Resource Is Nothing Then Return 0
            Return CType(Me.IndexProperty.Resource, Configuration.IP.BacnetIPTimerResource).PersistentValueIndex
        End Get
    End Property

    Public Property Persist As Boolean Implements IPersistentValue.Persist
        Get
            ' With no resource, Persist reads as False.
            If Me.IndexProperty.Resource Is Nothing Then Return False
            Return CType(Me.IndexProperty.Resource, Configuration.IP.BacnetIPTimerResource).Persist.Value
        End Get
        Set(value As Boolean)
            ' Setting the value with no resource assigned is silently ignored.
            If Me.IndexProperty.Resource Is Nothing Then Return
            Dim oResource As Configuration.IP.BacnetIPTimerResource = CType(Me.IndexProperty.Resource, Configuration.IP.BacnetIPTimerResource)
            ' A change event is raised only when the value actually differs, so writing the same
            ' value twice raises nothing.
            If oResource.Persist.Value <> value Then
                ' The event arguments capture the old value before the resource is updated.
                Dim ea As New PropertyChangedEventArgs(Me, "Persist", oResource.Persist.Value, value)
                oResource.Persist.Value = value
                Me.OnPropertyChanged(ea)
            End If
        End Set
    End Property
#End Region

#Region "Constructors"
    Public Sub New()
        ' The constructors set no width or formats. Only the ports are created here.
        Me.CreatePorts()
    End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
        Me.CreatePorts()
    End Sub

#End Region

#Region "Init"

    Public Overrides ReadOnly Property ExtraInformation() As String
        Get
            ' The cast yields Nothing when no resource is assigned, which selects the base text
            ' below.
            Dim b As Configuration.IP.BacnetIPTimerResource = CType(Me.IndexProperty.Resource, Configuration.IP.BacnetIPTimerResource)
            If b IsNot Nothing Then
                Dim direction As String = Braretix.Shared.Tools.EnumTools.GetEnumMemberDescription(GetType(Configuration.IP.BacnetIPTimerDirection), b.Direction.Value)
                Dim baseTime As String = Braretix.Shared.Tools.EnumTools.GetEnumMemberDescription(GetType(Configuration.IP.BacnetIPTimerBaseTime), b.TimeBase.Value)
                ' Joins the descriptions of the time base and the direction, time base first, as
                ' "timebase / direction".
                Return String.Format("{0} / {1}", baseTime, direction)
            Else
                Return MyBase.ExtraInformation
            End If
        End Get
    End Property

    Protected Overrides Sub CreateProperties()
        ' Only the "Index" property is added. The base CreateProperties is not called here.
        Me.Properties.Add(New LimitedResourceProperty("Index", Me.ResourceType))
    End Sub

    Private Sub CreatePorts()
        'Input ports
        Me.InputPorts.Add(New InputPort(Me, "Input", PortType.Input, False, 3))
        ' "InitValue" starts hidden and gets a default of 0.0. "Reset" is listed as a linked port
        ' for that default.
        Me.InputPorts.Add(New InputPort(Me, "InitValue", PortType.Input, False, 1))
        Me.InputPorts.Add(New InputPort(Me, "Reset", PortType.Input, False, 2))
        'Output ports
        Me.OutputPorts.Add(New OutputPort(Me, "Output", PortType.Output))
        Me.OutputPorts.Add(New OutputPort(Me, "Number", PortType.Output))
        ' "Output" is the primary output, and "Number" is created hidden.
        Me.OutputOutput.SetIsPrimary(True)
        Me.InitValueInput.Visible = False
        Me.NumberOutput.Visible = False
        Me.InitValueInput.DefaultValue = New DefaultValueInfo(0.0)
        Me.InitValueInput.DefaultValue.ConditionalLinkedPorts.Add(Me.ResetInput)
    End Sub
#End Region

#Region "IDynamicIOBlock"
    Private ReadOnly Property IDynamicIOBlock_UseDynamicPortCreation As Boolean Implements IDynamicIOBlock.UseDynamicPortCreation
        Get
            ' Always False, so the block keeps the fixed ports that CreatePorts made.
            Return False
        End Get
    End Property
#End Region

#Region "Clone"
    Public Overrides Function Clone() As Shape
        ' The copy gets default ports from the parameterless constructor before this block's shape
        ' properties are copied over.
        Dim shape As New BacnetIPTimer()
        MyBase.CopyShapeProperties(shape)
        Return shape
    End Function
#End Region
End Class
End Namespace
