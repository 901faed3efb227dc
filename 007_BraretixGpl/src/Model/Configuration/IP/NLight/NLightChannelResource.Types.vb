' Declares four data points of an nLight channel block, each a thin subclass of
' NLightChannelBacnetObjectResource that fixes only two values the base works from: Feature, which
' names the point, and ObjectType, which picks its BACnet object type. Attributes tie each class
' to the NLightChannel block type, give it a configuration key and display text, and set Use and
' Monitor as default modes. No class declares fields of its own, and both constructors forward
' straight to the base, so the index and any serialized state are handled there. To add a channel
' point, copy one class and give it a new NLightFeature value and a fitting object type.
Imports Braretix.Gpl.Model.Configuration.Common

Namespace Model.Configuration.IP.NLight

#Region "Online"
    ''' <summary>
    ''' The channel's online state, exposed as a BinaryInput. It defaults to Use and Monitor modes,
    ''' and its name is built from the channel label plus this feature.
    ''' </summary>
    <Serializable()> _
    <System.ComponentModel.Description("nLight Channel Online")> _
    <DefaultResourceMode(ResourceMode.Use Or ResourceMode.Monitor)> _
    <ResourceConfigurationInfo("NLightChannelOnline")> _
    <ResourceBlockInfo(GetType(Gpl.Model.Shapes.Blocks.IP.NLight.NLightChannel))> _
    Public Class NLightChannelOnlineResource
        Inherits NLightChannelBacnetObjectResource

#Region "Contructors"
        ''' <summary>
        ''' The index goes to the base unchanged, and this class does not read it.
        ''' </summary>
        Public Sub New(ByVal index As Integer)
            MyBase.New(index)
        End Sub

#Region "Serialization"
        ''' <summary>
        ''' Runtime serialization needs this signature to rebuild the object. Because the class
        ''' declares no fields, all restored state comes from the base constructor.
        ''' </summary>
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, _
                           ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub
#End Region

#End Region

#Region "Properties behavior"

        ''' <summary>
        ''' Feature supplies the suffix of the object name, so each channel data point class needs a
        ''' distinct value.
        ''' </summary>
        Public Overrides ReadOnly Property Feature() As NLightFeature
            Get
                ' The Online point's name ends with ChannelOnline, which keeps it apart from the
                ' three other channel points in this file.
                Return NLightFeature.ChannelOnline
            End Get
        End Property

        ''' <summary>
        ''' Online is the only channel point here that maps to BinaryInput. Changing this changes
        ''' the BACnet type reported for the point, not its name.
        ''' </summary>
        Public Overrides ReadOnly Property ObjectType() As Braretix.Network.Data.Bacnet.ObjectType
            Get
                Return Braretix.Network.Data.Bacnet.ObjectType.BinaryInput
            End Get
        End Property


#End Region

        ''' <summary>
        ''' This override only calls the base, so Online starts with exactly the base's properties.
        ''' The other three classes get the same result by not overriding at all.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()
        End Sub

    End Class
#End Region

#Region "Dimming Output Level"
    ''' <summary>
    ''' The channel's dimming output level, exposed as an AnalogValue. Its name is built from the
    ''' channel label plus this feature.
    ''' </summary>
    <Serializable()> _
    <System.ComponentModel.Description("nLight Channel Dimming Output Level")> _
    <DefaultResourceMode(ResourceMode.Use Or ResourceMode.Monitor)> _
    <ResourceConfigurationInfo("NLightChannelDimmingOutputLevel")> _
    <ResourceBlockInfo(GetType(Gpl.Model.Shapes.Blocks.IP.NLight.NLightChannel))> _
    Public Class NLightChannelDimmingOutputLevelResource
        Inherits NLightChannelBacnetObjectResource

#Region "Contructors"
        ''' <summary>
        ''' The constructors match the other channel points, so the index reaches only the base.
        ''' </summary>
        Public Sub New(ByVal index As Integer)
            MyBase.New(index)
        End Sub

#Region "Serialization"
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, _
                           ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub
#End Region

#End Region

#Region "Properties behavior"

        ''' <summary>
        ''' The enum value is ChannelDimLevel, not the class's DimmingOutputLevel wording, so search
        ''' for both names when tracing this point.
        ''' </summary>
        Public Overrides ReadOnly Property Feature() As NLightFeature
            Get
                Return NLightFeature.ChannelDimLevel
            End Get
        End Property

        ''' <summary>
        ''' This is the only channel point in the file whose object type is not two-state.
        ''' </summary>
        Public Overrides ReadOnly Property ObjectType() As Braretix.Network.Data.Bacnet.ObjectType
            Get
                Return Braretix.Network.Data.Bacnet.ObjectType.AnalogValue
            End Get
        End Property


#End Region

    End Class
#End Region

#Region "Occupied"
    ''' <summary>
    ''' The channel's occupied state, exposed as a BinaryValue. It defaults to Use and Monitor
    ''' modes.
    ''' </summary>
    <Serializable()> _
    <System.ComponentModel.Description("nLight Channel Occupied")> _
    <DefaultResourceMode(ResourceMode.Use Or ResourceMode.Monitor)> _
    <ResourceConfigurationInfo("NLightChannelOccupied")> _
    <ResourceBlockInfo(GetType(Gpl.Model.Shapes.Blocks.IP.NLight.NLightChannel))> _
    Public Class NLightChannelOccupiedResource
        Inherits NLightChannelBacnetObjectResource

#Region "Contructors"
        Public Sub New(ByVal index As Integer)
            MyBase.New(index)
        End Sub

#Region "Serialization"
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, _
                           ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub
#End Region

#End Region

#Region "Properties behavior"

        Public Overrides ReadOnly Property Feature() As NLightFeature
            Get
                ' ChannelOccupied is the only thing that separates this point's name from Relay
                ' State, since both classes return BinaryValue.
                Return NLightFeature.ChannelOccupied
            End Get
        End Property

        Public Overrides ReadOnly Property ObjectType() As Braretix.Network.Data.Bacnet.ObjectType
            Get
                ' Occupied and Relay State share this type, so a BACnet client can't tell them
                ' apart by type alone and must go by name.
                Return Braretix.Network.Data.Bacnet.ObjectType.BinaryValue
            End Get
        End Property

#End Region

    End Class
#End Region


#Region "Relay State"
    ''' <summary>
    ''' The channel's relay state. It shares the BinaryValue object type with Occupied, so only
    ''' Feature tells the two apart in object names.
    ''' </summary>
    <Serializable()> _
    <System.ComponentModel.Description("nLight Channel Relay State")> _
    <DefaultResourceMode(ResourceMode.Use Or ResourceMode.Monitor)> _
    <ResourceConfigurationInfo("NLightChannelRelayState")> _
    <ResourceBlockInfo(GetType(Gpl.Model.Shapes.Blocks.IP.NLight.NLightChannel))> _
    Public Class NLightChannelRelayStateResource
        Inherits NLightChannelBacnetObjectResource

#Region "Contructors"
        Public Sub New(ByVal index As Integer)
            MyBase.New(index)
        End Sub

#Region "Serialization"
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, _
                           ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub
#End Region

#End Region

#Region "Properties behavior"

        Public Overrides ReadOnly Property Feature() As NLightFeature
            Get
                ' This value must differ from ChannelOccupied. With both classes returning
                ' BinaryValue, equal features would give two points of the same type the same
                ' object name.
                Return NLightFeature.ChannelRelayState
            End Get
        End Property

        Public Overrides ReadOnly Property ObjectType() As Braretix.Network.Data.Bacnet.ObjectType
            Get
                Return Braretix.Network.Data.Bacnet.ObjectType.BinaryValue
            End Get
        End Property

#End Region

    End Class
#End Region

End Namespace
