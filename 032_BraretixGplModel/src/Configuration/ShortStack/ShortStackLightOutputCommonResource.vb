' Holds two DRF configuration properties for the nvoLightOutput network variable and answers the
' INetworkVariableStatusResource queries with fixed values. InitializeProperties creates both
' properties under fixed keys with defaults of 600 and 10. InternalSetupResource then binds them
' to the variable's SCPTmaxSendTime and SCPTminSendTime and sets their formats from the device's
' program ID. The property getters look up those keys, so they work only after
' InitializeProperties has run.
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Drf
Imports System.ComponentModel
Imports Braretix.Shared.Properties

Namespace Configuration.ShortStack

	''' <summary>
	''' Holds the send-time settings of the light output variable.
	''' </summary>
	<Serializable()>
	<System.ComponentModel.Description("Light Output Common")>
	<IncludeInStatistics(False)>
	<DefaultResourceMode(ResourceMode.MultipleIndexes Or ResourceMode.MultipleResources Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed)>
	Public Class ShortStackLightOutputCommonResource
		Inherits ShortStackCommonResource
		Implements INetworkVariableStatusResource

		''' <summary>
		''' One value per variable, reported through NumberOfValuesPerNV.
		''' </summary>
		Public Const NumberOfValuesPerGroup As Integer = 1

		''' <summary>
		''' Always 1, taken from the constant rather than from any instance state.
		''' </summary>
		Public ReadOnly Property NumberOfValuesPerNV As Integer Implements INetworkVariableStatusResource.NumberOfValuesPerNV
			Get
				Return NumberOfValuesPerGroup
			End Get
		End Property

		''' <summary>
		''' The key must match the string added in InitializeProperties, and the cast assumes the
		''' stored entry is a DrfConfigurationProperty.
		''' </summary>
		Public ReadOnly Property CovPeriod As DrfConfigurationProperty Implements INetworkVariableStatusResource.CovPeriod
			Get
				Return CType(Properties.Item("CovPeriod"), DrfConfigurationProperty)
			End Get
		End Property

		Public ReadOnly Property CovMinSendTime As DrfConfigurationProperty Implements INetworkVariableStatusResource.CovMinSendTime
			Get
				Return CType(Properties.Item("CovMinSendTime"), DrfConfigurationProperty)
			End Get
		End Property

		Public Sub New(ByVal index As Integer)
			MyBase.New(index)
		End Sub

		Protected Sub New(ByVal info As Runtime.Serialization.SerializationInfo, ByVal context As Runtime.Serialization.StreamingContext)
			' Restores a serialized instance; all state handling is left to the base class.
			MyBase.New(info, context)
		End Sub

		Protected Overrides Sub InitializeProperties()
			' Both Adds below must come before the default assignments, because the getters used
			' there look the entries up by key.
			MyBase.InitializeProperties()

			Properties.Add(New DrfConfigurationProperty(Me, "CovPeriod"))
			Properties.Add(New DrfConfigurationProperty(Me, "CovMinSendTime"))

			' Defaults; setup binds them to SCPTmaxSendTime and SCPTminSendTime of nvoLightOutput.
			CovPeriod.Value = 600
			CovMinSendTime.Value = 10
		End Sub

		Protected Overrides Sub InternalSetupResource()
			MyBase.InternalSetupResource()

			' The variable name ignores Index, so every instance binds the same two properties.
			ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(CovPeriod, String.Format("LonMarkObjects:ProgrammaticName=Program/NetworkVariables:ProgrammaticName={0}/ConfigurationProperties:ProgrammaticName=SCPTmaxSendTime", GetCommonVariableName())))
			' With the name filled in, this path ends in
			' ProgrammaticName=nvoLightOutput/ConfigurationProperties:ProgrammaticName=SCPTminSendTime.
			ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(CovMinSendTime, String.Format("LonMarkObjects:ProgrammaticName=Program/NetworkVariables:ProgrammaticName={0}/ConfigurationProperties:ProgrammaticName=SCPTminSendTime", GetCommonVariableName())))

			' Requires DevicePlatform.Device to be set; it is not checked here.
			Dim lonService As ILonService = CType(CType(DevicePlatform.Device, INetworkObject).GetService(Of ILonService)(), ILonService)

			' Each format pairs the same SCPT type name used in that property's binding path with
			' the program ID of the device's LON service.
			CovMinSendTime.Format = New TypeFormatInfo("SCPTminSendTime", lonService.ProgramId)
			CovPeriod.Format = New TypeFormatInfo("SCPTmaxSendTime", lonService.ProgramId)
		End Sub

		''' <summary>
		''' This string fills the {0} slot of both binding paths, so changing it moves both
		''' bindings.
		''' </summary>
		Public Function GetCommonVariableName() As String Implements INetworkVariableStatusResource.GetCommonVariableName
			Return "nvoLightOutput"
		End Function

		''' <summary>
		''' Private, so it is reachable only through INetworkVariableStatusResource.
		''' </summary>
		Private Function INetworkVariableStatusResource_GetCommonVariableFormat() As String Implements INetworkVariableStatusResource.GetCommonVariableFormat
			Return "UNVT_light_output"
		End Function
	End Class
End Namespace
