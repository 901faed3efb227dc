' Defines IP2 variants of BACnet IP blocks that reuse their BacnetIP base classes and add only
' what ties them to the IP2 platform. The SinglePlatformRequirement attributes limit each block to
' IP2, and some also to a template. The ResourceType overrides point a block at its IP2
' configuration resource type, which is the type the change-detection analyzers test in
' CanAnalyze. Each class has a deserialization constructor that delegates to its base. Each Clone
' override creates an instance of its own class, so a copy keeps its IP2 type.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks.IP
Imports Braretix.Gpl.Model.Types
Imports Braretix.Shared.Containers
Imports Braretix.Shared.Properties

Namespace Shapes.Blocks.IP2
''' <summary>
''' Requires both the IP2.Bacnet platform and the VavDiffPressure template; ResourceType names
''' IP2VavDiffPressureResource, which IP2VavDiffPressureGfxConfigurationAnalyzer accepts.
''' </summary>
<Serializable()>
<Braretix.Gpl.Model.Platforms.PlatformInheritedSurrogate()>
<SinglePlatformRequirement("IP2.Bacnet")>
<SinglePlatformRequirement("Template:VavDiffPressure")>
Public Class IP2VavDiffPressure
    Inherits BacnetIPVavDiffPressure

    Public Overrides ReadOnly Property ResourceType As Type
        Get
            Return GetType(Braretix.Gpl.Model.Configuration.IP2.IP2VavDiffPressureResource)
        End Get
    End Property

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Because the class is Serializable, deserialization needs this constructor, and it leaves
    ''' restoring state entirely to the base.
    ''' </summary>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

    ''' <summary>
    ''' Clone builds a new IP2VavDiffPressure instead of deferring to the base, so the copy keeps
    ''' this type and its ResourceType, and then CopyShapeProperties fills it from this shape.
    ''' </summary>
    Public Overloads Overrides Function Clone() As Shape
        Dim cloned As New IP2VavDiffPressure()
        Me.CopyShapeProperties(cloned)
        Return cloned
    End Function

End Class


''' <summary>
''' Follows the same pattern as the VAV pressure block, but for the VavActuatorCommand template,
''' mapping to IP2VavActuatorCommandResource.
''' </summary>
<Serializable()>
<Braretix.Gpl.Model.Platforms.PlatformInheritedSurrogate()>
<SinglePlatformRequirement("IP2.Bacnet")>
<SinglePlatformRequirement("Template:VavActuatorCommand")>
Public Class IP2VavInternalActuator
    Inherits BacnetIPVavInternalActuator

    Public Overrides ReadOnly Property ResourceType As Type
        Get
            Return GetType(Braretix.Gpl.Model.Configuration.IP2.IP2VavActuatorCommandResource)
        End Get
    End Property

    Public Sub New()
        MyBase.New()
    End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

    Public Overloads Overrides Function Clone() As Shape
        Dim cloned As New IP2VavInternalActuator()
        Me.CopyShapeProperties(cloned)
        Return cloned
    End Function

End Class

''' <summary>
''' The Weather IP2 block.
''' </summary>
<Serializable()>
<Braretix.Gpl.Model.Platforms.PlatformInheritedSurrogate()>
<SinglePlatformRequirement("IP2")>
Public Class IP2Weather
    Inherits BacnetIPWeather

    ''' <summary>
    ''' IP2Weather needs only the IP2 platform, not IP2.Bacnet, and it does not override
    ''' ResourceType, so it inherits BacnetIPWeather's value.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

    Public Overloads Overrides Function Clone() As Shape
        Dim cloned As New IP2Weather()
        Me.CopyShapeProperties(cloned)
        Return cloned
    End Function

End Class


''' <summary>
''' This block also replaces how the base creates its alarm ports.
''' </summary>
<Serializable()>
<Braretix.Gpl.Model.Platforms.PlatformInheritedSurrogate()>
<SinglePlatformRequirement("IP2.Bacnet")>
Public Class IP2BacnetAnalogValue
    Inherits BacnetIPAnalogValue

    Public Overrides ReadOnly Property ResourceType As Type
        Get
            Return GetType(Braretix.Gpl.Model.Configuration.IP2.IP2BacnetAnalogValueResource)
        End Get
    End Property

    Public Sub New()
        MyBase.New()
    End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

    ''' <summary>
    ''' The three port names here must stay identical to the string keys in AlarmLowLimitInput,
    ''' AlarmHighLimitInput and AlarmDeadbandInput, because those properties look ports up by name.
    ''' </summary>
    Protected Overrides Sub CreateAlarmInputPorts()
        Me.InputPorts.Add(New InputPort(Me, "AlarmHighLimit", PortType.[Property], False, 6))
        Me.InputPorts.Add(New InputPort(Me, "AlarmLowLimit", PortType.[Property], False, 7))
        Me.InputPorts.Add(New InputPort(Me, "AlarmDeadband", PortType.[Property], False, 8))
        ' Hiding happens after the Adds because the accessor properties can only find ports that
        ' are already in InputPorts; all three alarm inputs start hidden.
        Me.AlarmHighLimitInput.Visible = False
        Me.AlarmLowLimitInput.Visible = False
        Me.AlarmDeadbandInput.Visible = False
    End Sub

    ''' <summary>
    ''' Browsable(False) keeps these port accessors out of designer property grids.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property AlarmLowLimitInput() As InputPort
        Get
            Return CType(Me.InputPorts("AlarmLowLimit"), InputPort)
        End Get
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property AlarmHighLimitInput() As InputPort
        Get
            Return CType(Me.InputPorts("AlarmHighLimit"), InputPort)
        End Get
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property AlarmDeadbandInput() As InputPort
        Get
            Return CType(Me.InputPorts("AlarmDeadband"), InputPort)
        End Get
    End Property

    ''' <summary>
    ''' Clone creates an IP2BacnetAnalogValue so the copy keeps this override's alarm port layout,
    ''' then copies properties onto it.
    ''' </summary>
    Public Overloads Overrides Function Clone() As Shape
        Dim cloned As New IP2BacnetAnalogValue()
        Me.CopyShapeProperties(cloned)
        Return cloned
    End Function

End Class


''' <summary>
''' Binary-value counterpart, restricted to IP2.Bacnet and mapped to IP2BacnetBinaryValueResource;
''' its alarm ports are left to the base.
''' </summary>
<Serializable()>
<Braretix.Gpl.Model.Platforms.PlatformInheritedSurrogate()>
<SinglePlatformRequirement("IP2.Bacnet")>
Public Class IP2BacnetBinaryValue
    Inherits BacnetIPBinaryValue

    Public Overrides ReadOnly Property ResourceType As Type
        Get
            Return GetType(Braretix.Gpl.Model.Configuration.IP2.IP2BacnetBinaryValueResource)
        End Get
    End Property

    Public Sub New()
        MyBase.New()
    End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

    Public Overloads Overrides Function Clone() As Shape
        Dim cloned As New IP2BacnetBinaryValue()
        Me.CopyShapeProperties(cloned)
        Return cloned
    End Function

End Class


''' <summary>
''' Multi-state counterpart mapped to IP2BacnetMultiStateValueResource, whose Clone, like the
''' others, returns its own type.
''' </summary>
<Serializable()>
<Braretix.Gpl.Model.Platforms.PlatformInheritedSurrogate()>
<SinglePlatformRequirement("IP2.Bacnet")>
Public Class IP2BacnetMultiStateValue
    Inherits BacnetIPMultiStateValue

    Public Overrides ReadOnly Property ResourceType As Type
        Get
            Return GetType(Braretix.Gpl.Model.Configuration.IP2.IP2BacnetMultiStateValueResource)
        End Get
    End Property

    Public Sub New()
        MyBase.New()
    End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

    Public Overloads Overrides Function Clone() As Shape
        Dim cloned As New IP2BacnetMultiStateValue()
        Me.CopyShapeProperties(cloned)
        Return cloned
    End Function

End Class

End Namespace
