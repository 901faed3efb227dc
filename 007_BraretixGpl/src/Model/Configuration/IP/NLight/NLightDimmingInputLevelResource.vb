' Defines the nLight dimming-input level as a resource of the NLightDevice block, typed as a
' BACnet analog input.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Shapes.Blocks.IP.NLight
Imports Braretix.Network.Data.Bacnet

Namespace Model.Configuration.IP.NLight
    ''' <summary>
    ''' As a device object, a non-InSync status on it makes a linked profile record PartiallyInSync
    ''' instead of InSync.
    ''' </summary>
    <Serializable()>
    <Description("nLight Dimming Input Level")>
    <ResourceConfigurationInfo("NLightDimmingInputLevel")>
    <DefaultResourceModeAttribute(CType(117, ResourceMode))>
    <ResourceBlockInfo(GetType(NLightDevice))>
    Public Class NLightDimmingInputLevelResource
        Inherits NLightDeviceBacnetObjectResource

        ''' <summary>
        ''' Passed by a linked profile to ComposeObjectIdentifier, so changing it shifts the
        ''' object's derived index.
        ''' </summary>
        Public Overrides ReadOnly Property Feature As NLightFeature
            Get
                Return NLightFeature.DimInLevel
            End Get
        End Property

        Public Overrides ReadOnly Property ObjectType As ObjectType
            Get
                Return ObjectType.AnalogInput
            End Get
        End Property

        ''' <summary>
        ''' The given index may later be replaced by the one a linked profile derives.
        ''' </summary>
        Public Sub New(index As Integer)
            MyBase.New(index)
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()
        End Sub

        Protected Overrides Sub InternalSetupResource()
            MyBase.InternalSetupResource()
        End Sub

    End Class

End Namespace
