' Defines the nLight photocell-inhibit state as a resource of the NLightDevice block on the
' pole-based object base, typed as a BACnet binary input.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Shapes.Blocks.IP.NLight
Imports Braretix.Network.Data.Bacnet

Namespace Model.Configuration.IP.NLight
    <Serializable()>
    <Description("nLight Photocell Inhibiting")>
    <ResourceConfigurationInfo("NLightPhotocellInhibit")>
    <DefaultResourceModeAttribute(CType(117, ResourceMode))>
    <ResourceBlockInfo(GetType(NLightDevice))>
    Public Class NLightPhotocellInhibitResource
        Inherits NLightDevicePoleBacnetObjectResource

        ''' <summary>
        ''' Combined with any pole number when a linked profile derives this object's index through
        ''' ComposeObjectIdentifier.
        ''' </summary>
        Public Overrides ReadOnly Property Feature As NLightFeature
            Get
                Return NLightFeature.PCellInhibit
            End Get
        End Property

        Public Overrides ReadOnly Property ObjectType As ObjectType
            Get
                Return ObjectType.BinaryInput
            End Get
        End Property

        ''' <summary>
        ''' Initial index only; a linked profile may move it.
        ''' </summary>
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
