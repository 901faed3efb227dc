' Defines a common resource that owns one shared network variable for each group of four values,
' deriving the variable's name and type from the resource index. Setup binds the two COV timing
' properties to the SCPTmaxSendTime and SCPTminSendTime configuration properties of that variable,
' then gives them LON formats from the device's program id.
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared.Properties

Namespace Configuration.ShortStack

<Serializable()>
<System.ComponentModel.Description("SmartVue Module Common")>
<IncludeInStatistics(False)>
<DefaultResourceMode(ResourceMode.MultipleIndexes Or ResourceMode.MultipleResources Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed)>
<ResourceConfigurationInfo("SmartVueModuleCommon")>
Public Class ShortStackSmartVueModuleCommonResource
    Inherits ShortStackCommonResource
    Implements INetworkVariableStatusResource

  ''' <summary>
  ''' Group size: each common variable carries four values, which drives the numbering in the name
  ''' and type below.
  ''' </summary>
  Public Const NumberOfValuesPerGroup As Integer = 4

  Public ReadOnly Property NumberOfValuesPerNV As Integer Implements INetworkVariableStatusResource.NumberOfValuesPerNV
    Get
      Return NumberOfValuesPerGroup
    End Get
  End Property

  Public ReadOnly Property CovPeriod As DrfConfigurationProperty Implements INetworkVariableStatusResource.CovPeriod
    Get
      Return Properties("CovPeriod")
    End Get
  End Property

  Public ReadOnly Property CovMinSendTime As DrfConfigurationProperty Implements INetworkVariableStatusResource.CovMinSendTime
    Get
      Return Properties("CovMinSendTime")
    End Get
  End Property

  Public Sub New(index As Integer)
    MyBase.New(index)
  End Sub
  ' For serialization purposes only
  Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
    MyBase.New(info, context)
  End Sub

  Protected Overrides Sub InitializeProperties()
    MyBase.InitializeProperties()
    Properties.Add(New DrfConfigurationProperty(Me, "CovPeriod"))
    Properties.Add(New DrfConfigurationProperty(Me, "CovMinSendTime"))

    ' Defaults are applied right after the properties are added, before any binding exists.
    CovPeriod.Value = 600
    CovMinSendTime.Value = 10
  End Sub

  Protected Overrides Sub InternalSetupResource()
    MyBase.InternalSetupResource()

    ' Binding paths are built from GetCommonVariableName, so they follow Index; with Index 0 the
    ' path targets nvoComSensr01_04.
    ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(CovPeriod, String.Format("LonMarkObjects:ProgrammaticName=Program/NetworkVariables:ProgrammaticName={0}/ConfigurationProperties:ProgrammaticName=SCPTmaxSendTime", GetCommonVariableName())))
    ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(CovMinSendTime, String.Format("LonMarkObjects:ProgrammaticName=Program/NetworkVariables:ProgrammaticName={0}/ConfigurationProperties:ProgrammaticName=SCPTminSendTime", GetCommonVariableName())))

    Dim lonService = DevicePlatform.Device.GetService(Of Network.Data.Lon.ILonService)()
    ' Formats are set after binding, using the device's program id, and each property is saved
    ' afterwards.
    CovMinSendTime.Format = New Network.Data.Lon.TypeFormatInfo("SCPTminSendTime", lonService.ProgramId)
    CovPeriod.Format = New Network.Data.Lon.TypeFormatInfo("SCPTmaxSendTime", lonService.ProgramId)

    CovMinSendTime.Save()
    CovPeriod.Save()
  End Sub

  ''' <summary>
  ''' Index 2 gives values 9 through 12 and the name nvoComSensr09_12; the 00 format pads to two
  ''' digits but does not truncate, so values above 99 widen the name.
  ''' </summary>
  Public Function GetCommonVariableName() As String Implements INetworkVariableStatusResource.GetCommonVariableName
    Dim firstRes = (NumberOfValuesPerNV * Index) + 1
    Dim lastRes = (NumberOfValuesPerNV * Index) + NumberOfValuesPerNV
    Return String.Format("nvoComSensr{0:00}_{1:00}", firstRes, lastRes)
  End Function

  ''' <summary>
  ''' Same range as the name but unpadded, e.g. Index 0 gives UNVT_comsensor_1to4, so variable name
  ''' and type stay paired by Index.
  ''' </summary>
  Public Function GetCommonVariableFormat() As String Implements INetworkVariableStatusResource.GetCommonVariableFormat
    Dim firstRes = (NumberOfValuesPerNV * Index) + 1
    Dim lastRes = (NumberOfValuesPerNV * Index) + NumberOfValuesPerNV
    Return String.Format("UNVT_comsensor_{0}to{1}", firstRes, lastRes)
  End Function
End Class
End Namespace
