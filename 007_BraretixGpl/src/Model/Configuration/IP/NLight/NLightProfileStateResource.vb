Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Shapes.Blocks.IP.NLight

Namespace Model.Configuration.IP.NLight

	''' <summary>
	''' Represents a nLight "profile state" resource.
	''' </summary>
	<Serializable()>
	<System.ComponentModel.Description("nLight Profile State")>
	<DefaultResourceMode(ResourceMode.IPNetwork)>
	<ResourceConfigurationInfo("NLightProfileState")>
	<ResourceBlockInfo(GetType(NLightDevice))>
	Public Class NLightProfileStateResource
		Inherits NLightProfileBacnetObjectResource


		''' <summary>
		''' This constant feeds the short object name and the feature label that the base class
		''' builds.
		''' </summary>
		Public Overrides ReadOnly Property Feature As NLightFeature
			Get
				Return NLightFeature.ProfileState
			End Get
		End Property

		''' <summary>
		''' Each profile state is exposed as a BACnet binary value object.
		''' </summary>
		Public Overrides ReadOnly Property ObjectType As ObjectType
			Get
				Return Braretix.Network.Data.Bacnet.ObjectType.BinaryValue
			End Get
		End Property


		''' <summary>
		''' Initializes a new instance of the <see cref="NLightProfileStateResource"/> class.
		''' </summary>
		''' <param name="index">The index of the resource.</param>
		Public Sub New(ByVal index As Integer)
			' The index is zero-based; the XML reader creates this resource at ObjectInstance - 1.
			MyBase.New(index)
		End Sub

		''' <summary>
		''' Initializes a new instance of the <see cref="NLightProfileStateResource"/> class.
		''' </summary>
		''' <param name="info">The serialization information.</param>
		''' <param name="context">The streaming context.</param>
		Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
			MyBase.New(info, context)
		End Sub


		''' <summary>
		''' Initializes the properties.
		''' </summary>
		Protected Overrides Sub InitializeProperties()
			' This adds nothing of its own. Mode, InSyncStatus, FeatureName and ShortObjectName
			' come from the base class.
			MyBase.InitializeProperties()
		End Sub

	End Class
End Namespace
