' Declares the battery status data point of an nLight device block. It subclasses
' NLightDeviceBacnetObjectResource and binds to the NLightDevice block type, while the channel
' points bind to NLightChannel. Like them, it holds no fields and only fixes Feature and
' ObjectType, and both constructors forward to the base.
Imports Braretix.Gpl.Model.Configuration.Common

Namespace Model.Configuration.IP.NLight

#Region "Battery Status"
    ''' <summary>
    ''' The device's battery status, exposed as a MultiStateInput. It defaults to Use and Monitor
    ''' modes.
    ''' </summary>
    <Serializable()> _
    <System.ComponentModel.Description("nLight Battery Status")> _
    <DefaultResourceMode(ResourceMode.Use Or ResourceMode.Monitor)> _
    <ResourceConfigurationInfo("NLightBatteryStatus")> _
    <ResourceBlockInfo(GetType(Gpl.Model.Shapes.Blocks.IP.NLight.NLightDevice))> _
    Public Class NLightBatteryStatusResource
        Inherits NLightDeviceBacnetObjectResource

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
                Return NLightFeature.BatteryStatus
            End Get
        End Property

        Public Overrides ReadOnly Property ObjectType() As Braretix.Network.Data.Bacnet.ObjectType
            Get
                ' A multi-state type reports the battery status as one of several numbered states
                ' rather than as on or off.
                Return Braretix.Network.Data.Bacnet.ObjectType.MultiStateInput
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Despite the note, this override only calls the base, so the point's initial properties
        ''' are exactly the base's.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            'System properties
            MyBase.InitializeProperties()
        End Sub

    End Class
#End Region

End Namespace
