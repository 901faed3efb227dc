' Defines the nLight dimming-output level as a resource of the NLightDevice block on the
' pole-based object base, typed as a BACnet analog value.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Shapes.Blocks.IP.NLight
Imports Braretix.Network.Data.Bacnet

Namespace Model.Configuration.IP.NLight
    <Serializable()>
    <Description("nLight Dimming Output Level")>
    <ResourceConfigurationInfo("NLightDimmingOutputLevel")>
    <DefaultResourceModeAttribute(CType(117, ResourceMode))>
    <ResourceBlockInfo(GetType(NLightDevice))>
    Public Class NLightDimmingOutputLevelResource
        Inherits NLightDevicePoleBacnetObjectResource

        ''' <summary>
        ''' A linked profile derives this object's index from the feature plus, for objects
        ''' implementing INLightPoleFeatureResource, the pole number.
        ''' </summary>
        Public Overrides ReadOnly Property Feature As NLightFeature
            Get
                Return NLightFeature.DimLevel
            End Get
        End Property

        Public Overrides ReadOnly Property ObjectType As ObjectType
            Get
                ' Analog value rather than input, unlike the device-based level points.
                Return ObjectType.AnalogValue
            End Get
        End Property

        Public Sub New(index As Integer)
            MyBase.New(index)
        End Sub

        ''' <summary>
        ''' Deserialization constructor; the base restores the state.
        ''' </summary>
        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

    End Class
End Namespace
