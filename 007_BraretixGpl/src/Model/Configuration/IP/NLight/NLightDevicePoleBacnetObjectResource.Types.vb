' Declares the nLight device BACnet object for the system input level, whose feature is fixed to
' SystemInLevel and whose BACnet object type is AnalogInput. Its attributes give it a description,
' default modes Use and Monitor, a configuration name and the NLightDevice block. Its constructors
' only pass through to the pole base class.
Imports Braretix.Gpl.Model.Configuration.Common

Namespace Model.Configuration.IP.NLight

#Region "System Input Level"
    <Serializable()> _
    <System.ComponentModel.Description("nLight System Input Level")> _
    <DefaultResourceMode(ResourceMode.Use Or ResourceMode.Monitor)> _
    <ResourceConfigurationInfo("NLightSystemInputLevel")> _
    <ResourceBlockInfo(GetType(Gpl.Model.Shapes.Blocks.IP.NLight.NLightDevice))> _
    Public Class NLightSystemInputLevelResource
        Inherits NLightDevicePoleBacnetObjectResource

#Region "Contructors"
        Public Sub New(ByVal index As Integer)
            MyBase.New(index)
        End Sub

#Region "Serialization"
        ''' <summary>
        ''' Deserialization constructor required by the Serializable attribute; all of the state is
        ''' restored by the base class.
        ''' </summary>
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, _
                           ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub
#End Region

#End Region

#Region "Properties behavior"

        ''' <summary>
        ''' The feature is constant for this class, and the base class can use it to tell this
        ''' object apart from the device's other BACnet objects.
        ''' </summary>
        Public Overrides ReadOnly Property Feature() As NLightFeature
            Get
                Return NLightFeature.SystemInLevel
            End Get
        End Property

        ''' <summary>
        ''' Reported as an analog input, which matches a level value rather than an on/off state.
        ''' </summary>
        Public Overrides ReadOnly Property ObjectType() As Braretix.Network.Data.Bacnet.ObjectType
            Get
                Return Braretix.Network.Data.Bacnet.ObjectType.AnalogInput
            End Get
        End Property

#End Region

    End Class
#End Region

End Namespace
