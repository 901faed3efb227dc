' Configures the common status variable of one group of seven wireless input values, chosen by
' Index. Two DRF properties, CovPeriod and CovMinSendTime, are created with defaults. At setup
' they are bound to SCPTmaxSendTime and SCPTminSendTime of that variable under the Program object,
' with formats taken from the device's program id. The variable's name and its format name are
' derived from Index.
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Drf
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared.Properties

Namespace Configuration.ShortStack

	<Serializable()>
	<System.ComponentModel.Description("Wireless Input Common")>
	<IncludeInStatistics(False)>
	<DefaultResourceMode(ResourceMode.MultipleIndexes Or ResourceMode.MultipleResources Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed)>
	<ResourceConfigurationInfo("WirelessInputCommon")>
	Public Class ShortStackWirelessInputCommonResource
		Inherits ShortStackCommonResource
		Implements INetworkVariableStatusResource

		''' <summary>
		''' Size of one group; NumberOfValuesPerNV exposes the same count.
		''' </summary>
		Public Const NumberOfValuesPerGroup As Integer = 7

		Public ReadOnly Property NumberOfValuesPerNV As Integer Implements INetworkVariableStatusResource.NumberOfValuesPerNV
			Get
				Return NumberOfValuesPerGroup
			End Get
		End Property

		Public ReadOnly Property CovPeriod As DrfConfigurationProperty Implements INetworkVariableStatusResource.CovPeriod
			Get
				' Looked up by key, so this property is only available after InitializeProperties
				' has added it.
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
			MyBase.New(info, context)
		End Sub

		Protected Overrides Sub InitializeProperties()
			MyBase.InitializeProperties()

			Properties.Add(New DrfConfigurationProperty(Me, "CovPeriod"))
			Properties.Add(New DrfConfigurationProperty(Me, "CovMinSendTime"))

			' Defaults are assigned after both properties are added, because the getters look them
			' up in Properties.
			CovPeriod.Value = 600
			CovMinSendTime.Value = 10
		End Sub

		Protected Overrides Sub InternalSetupResource()
			MyBase.InternalSetupResource()

			' The query path names the variable without quotes, for example
			' ProgrammaticName=nvoWrIn01_07 for Index 0.
			ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(CovPeriod, String.Format("LonMarkObjects:ProgrammaticName=Program/NetworkVariables:ProgrammaticName={0}/ConfigurationProperties:ProgrammaticName=SCPTmaxSendTime", GetCommonVariableName())))
			ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(CovMinSendTime, String.Format("LonMarkObjects:ProgrammaticName=Program/NetworkVariables:ProgrammaticName={0}/ConfigurationProperties:ProgrammaticName=SCPTminSendTime", GetCommonVariableName())))

			' Requires an attached device that provides an ILonService; its ProgramId selects the
			' type formats.
			Dim lonService As ILonService = CType(CType(DevicePlatform.Device, INetworkObject).GetService(Of ILonService)(), ILonService)

			CovMinSendTime.Format = New TypeFormatInfo("SCPTminSendTime", lonService.ProgramId)
			CovPeriod.Format = New TypeFormatInfo("SCPTmaxSendTime", lonService.ProgramId)
		End Sub

		Public Function GetCommonVariableName() As String Implements INetworkVariableStatusResource.GetCommonVariableName
			' Index 0 gives 1 to 7 and "nvoWrIn01_07"; Index 1 gives 8 to 14 and "nvoWrIn08_14".
			' The end is always start plus 6, and numbers are padded to at least two digits.
			Dim start As Integer = Index * NumberOfValuesPerGroup + 1
			Dim [end] As Integer = Index * NumberOfValuesPerGroup + 7
			Return String.Format("nvoWrIn{0:00}_{1:00}", start, [end])
		End Function

		Public Function GetCommonVariableFormat() As String Implements INetworkVariableStatusResource.GetCommonVariableFormat
			' Same range as the variable name but without padding: Index 1 gives
			' "UNVT_variable_numf_8to14".
			Dim start As Integer = Index * NumberOfValuesPerGroup + 1
			Dim [end] As Integer = Index * NumberOfValuesPerGroup + 7
			Return String.Format("UNVT_variable_numf_{0}to{1}", start, [end])
		End Function
	End Class
End Namespace
