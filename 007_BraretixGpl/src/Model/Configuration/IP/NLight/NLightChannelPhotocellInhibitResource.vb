' Defines the resource for an nLight channel's photocell inhibit. Its overrides fix the nLight
' feature and map it to a BACnet binary input. Construction and all other behaviour are left to
' NLightChannelBacnetObjectResource.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Shapes.Blocks.IP.NLight
Imports Braretix.Network.Data.Bacnet

Namespace Model.Configuration.IP.NLight

	''' <summary>
	''' Resource that contains nLight Channel Photocell Inhibit information
	''' </summary>
	''' <remarks>
	''' Mapped on Bacnet Binary Input
	''' </remarks>
	<Serializable()>
	<Description("nLight Channel Photocell Inhibit")>
	<DefaultResourceMode(ResourceMode.Managed)>
	<ResourceConfigurationInfo("NLightChannelPhotocellInhibit")>
	<ResourceBlockInfo(GetType(NLightChannel))>
	Public Class NLightChannelPhotocellInhibitResource
		Inherits NLightChannelBacnetObjectResource


		Public Overrides ReadOnly Property Feature As NLightFeature
			Get
				Return NLightFeature.ChannelPhotocellInhibit
			End Get
		End Property

		Public Overrides ReadOnly Property ObjectType As ObjectType
			Get
				' Returns a binary input, unlike the analog input that the active-load resource
				' returns.
				Return ObjectType.BinaryInput
			End Get
		End Property

		Public Sub New(ByVal index As Integer)
			MyBase.New(index)
		End Sub

		''' <summary>
		''' Rebuilds the object from serialized data and leaves all state handling to the base.
		''' </summary>
		Protected Sub New(ByVal info As Runtime.Serialization.SerializationInfo, ByVal context As Runtime.Serialization.StreamingContext)
			MyBase.New(info, context)
		End Sub

	End Class

End Namespace
