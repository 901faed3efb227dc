' Defines the resource for an nLight channel's active load. Its overrides fix the nLight feature
' and set the BACnet object type to analog input. Construction and property setup are left
' entirely to NLightChannelBacnetObjectResource.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Shapes.Blocks.IP.NLight
Imports Braretix.Network.Data.Bacnet

Namespace Model.Configuration.IP.NLight

	''' <summary>
	''' Resource that contains nLight Channel Active Load information
	''' </summary>
	''' <remarks>
	''' Mapped on Bacnet Analog Input
	''' </remarks>
	<Serializable()>
	<Description("nLight Channel Active Load")>
	<DefaultResourceMode(ResourceMode.Managed)>
	<ResourceConfigurationInfo("NLightChannelActiveLoad")>
	<ResourceBlockInfo(GetType(NLightChannel))>
	Public Class NLightChannelActiveLoadResource
		Inherits NLightChannelBacnetObjectResource

		Public Overrides ReadOnly Property Feature As NLightFeature
			Get
				Return NLightFeature.ChannelActiveLoad
			End Get
		End Property

		Public Overrides ReadOnly Property ObjectType As ObjectType
			Get
				Return ObjectType.AnalogInput
			End Get
		End Property

		''' <summary>
		''' The index goes to the base constructor unchanged.
		''' </summary>
		Public Sub New(ByVal index As Integer)
			MyBase.New(index)
		End Sub

		''' <summary>
		''' Rebuilds the object from serialized data and leaves all state handling to the base.
		''' </summary>
		Protected Sub New(ByVal info As Runtime.Serialization.SerializationInfo, ByVal context As Runtime.Serialization.StreamingContext)
			MyBase.New(info, context)
		End Sub

		''' <summary>
		''' Adds no properties of its own; the override only runs the base setup.
		''' </summary>
		Protected Overrides Sub InitializeProperties()
			MyBase.InitializeProperties()
		End Sub

	End Class

End Namespace
