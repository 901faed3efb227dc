' Defines two ShortStack common resources, one for hardware outputs and one for hardware inputs,
' each with a change-of-value period and a minimum send time. InitializeProperties registers both
' properties and gives them defaults of 600 and 10. InternalSetupResource then finds the status at
' this resource's Index in the matching component of the device template. When a status is found,
' it binds both properties to that network variable's SCPTmaxSendTime and SCPTminSendTime
' configuration properties. It then attaches LON type formats taken from the device's program id
' and saves both properties. Only the output resource implements INetworkVariableStatusResource.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.Infrastructure
Imports Braretix.Gpl.Model.Platforms.ShortStack
Imports Braretix.Shared
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Braretix.Network.Data

Namespace Configuration.ShortStack

   ''' <summary>
   ''' Resource used to configure ShortStack hardware output common resource
   ''' </summary>
   <Serializable()> _
   <Description("Hardware Output Common")>
   <IncludeInStatistics(False)> _
   <DefaultResourceMode(ResourceMode.MultipleIndexes Or ResourceMode.MultipleResources Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed)> _
   <ResourceConfigurationInfo("HardwareOutputCommon")> _
   Public Class ShortStackHardwareOutputCommonResource
      Inherits ShortStackCommonResource
      Implements INetworkVariableStatusResource

      ''' <summary>
      ''' Number of values used for each group
      ''' </summary>
      Public Const NumberOfValuesPerGroup As Integer = 12

      ''' <summary>
      ''' Number of values used for each network variable
      ''' </summary>
      Public ReadOnly Property NumberOfValuesPerNV As Integer Implements INetworkVariableStatusResource.NumberOfValuesPerNV
         Get
            ' Each network variable takes one whole group, so the per-variable count reuses the
            ' group constant of 12.
            Return NumberOfValuesPerGroup
         End Get
      End Property

      ''' <summary>
      ''' Change of value period property
      ''' </summary>
      Public ReadOnly Property CovPeriod As DrfConfigurationProperty Implements INetworkVariableStatusResource.CovPeriod
         Get
            ' The key must match the name added in InitializeProperties; before that runs, the
            ' lookup finds no property.
            Return DirectCast(Properties.Item("CovPeriod"), DrfConfigurationProperty)
         End Get
      End Property

      ''' <summary>
      ''' Change of value min send time property
      ''' </summary>
      Public ReadOnly Property CovMinSendTime As DrfConfigurationProperty Implements INetworkVariableStatusResource.CovMinSendTime
         Get
            Return DirectCast(Properties.Item("CovMinSendTime"), DrfConfigurationProperty)
         End Get
      End Property

      ''' <summary>
      ''' constructor, an identifier must supplied
      ''' </summary>
      Public Sub New(index As Integer)
         ' Index selects which hardware output status in the device template this resource maps
         ' to, through GetCommonVariableName and GetCommonVariableFormat.
         MyBase.New(index)
      End Sub

      ''' <summary>
      ''' Used for serialization
      ''' </summary>
      Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
         MyBase.New(info, context)
      End Sub

      ''' <summary>
      ''' The base properties are registered first. The two new properties must be added before
      ''' their defaults are set, because CovPeriod and CovMinSendTime fetch them from Properties by
      ''' name.
      ''' </summary>
      Protected Overrides Sub InitializeProperties()
         MyBase.InitializeProperties()

         Properties.Add(New DrfConfigurationProperty(Me, "CovPeriod"))
         Properties.Add(New DrfConfigurationProperty(Me, "CovMinSendTime"))

         ' These defaults hold until setup. InternalSetupResource saves whatever values the
         ' properties carry at that point.
         CovPeriod.Value = 600
         CovMinSendTime.Value = 10
      End Sub

      Protected Overrides Sub InternalSetupResource()
         MyBase.InternalSetupResource()

         ' A status missing at Index gives Nothing, so no bindings are added, but formats are
         ' still set. With no platform the name is an empty string, which is not Nothing. For a
         ' status named nvoOut, the max path ends in
         ' NetworkVariables:ProgrammaticName=nvoOut/ConfigurationProperties:ProgrammaticName=SCPTmaxSendTime.
         If GetCommonVariableName() IsNot Nothing Then
            ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(CovPeriod, String.Format("LonMarkObjects:ProgrammaticName=Program/NetworkVariables:ProgrammaticName={0}/ConfigurationProperties:ProgrammaticName=SCPTmaxSendTime", GetCommonVariableName())))
            ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(CovMinSendTime, String.Format("LonMarkObjects:ProgrammaticName=Program/NetworkVariables:ProgrammaticName={0}/ConfigurationProperties:ProgrammaticName=SCPTminSendTime", GetCommonVariableName())))
         End If

         ' The program id from the device's LON service ties each SCPT type format to this
         ' device's program. Format is assigned before Save, so both properties are saved with
         ' their formats in place.
         Dim service = DevicePlatform.Device.GetService(Of Network.Data.Lon.ILonService)()
         CovMinSendTime.Format = New Network.Data.Lon.TypeFormatInfo("SCPTminSendTime", service.ProgramId)
         CovPeriod.Format = New Network.Data.Lon.TypeFormatInfo("SCPTmaxSendTime", service.ProgramId)
         CovMinSendTime.Save()
         CovPeriod.Save()
      End Sub

      ''' <summary>
      ''' Returns the empty string when the resource has no platform, Nothing when the template has
      ''' no output status at Index, and otherwise the status name. The casts expect a
      ''' ShortStackPlatform whose template contains a HardwareOutputCommonComponent.
      ''' </summary>
      Public Function GetCommonVariableName() As String Implements INetworkVariableStatusResource.GetCommonVariableName
         Dim name = String.Empty
         If (DevicePlatform IsNot Nothing) Then
            Dim status = DirectCast(DirectCast(DevicePlatform, ShortStackPlatform).DeviceTemplate.GetComponent(GetType(HardwareOutputCommonComponent)), HardwareOutputCommonComponent).GetHardwareOutputStatus(Index)
            If (status IsNot Nothing) Then
               name = status.Name
            Else
               name = Nothing
            End If
         End If
         Return name
      End Function

      ''' <summary>
      ''' Unlike GetCommonVariableName, this does not check the status for Nothing, so it expects an
      ''' output status to exist at Index whenever a platform is attached.
      ''' </summary>
      Public Function GetCommonVariableFormat() As String Implements INetworkVariableStatusResource.GetCommonVariableFormat
         Dim format = String.Empty
         If (DevicePlatform IsNot Nothing) Then
            format = DirectCast(DirectCast(DevicePlatform, ShortStackPlatform).DeviceTemplate.GetComponent(GetType(HardwareOutputCommonComponent)), HardwareOutputCommonComponent).GetHardwareOutputStatus(Index).Format
         End If
         Return format
      End Function

   End Class

   ''' <summary>
   ''' Resource used to configure ShortStack hardware input common resource
   ''' </summary>
   <Serializable()> _
   <Description("Hardware Input Common")>
   <IncludeInStatistics(False)> _
   <DefaultResourceMode(ResourceMode.MultipleIndexes Or ResourceMode.MultipleResources Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed)> _
   <ResourceConfigurationInfo("HardwareInputCommon")> _
   Public Class ShortStackHardwareInputCommonResource
      Inherits ShortStackCommonResource

      ''' <summary>
      ''' Number of values used for each group
      ''' </summary>
      Public Const NumberOfValuesPerGroup As Integer = 7

      ''' <summary>
      ''' Change of value period property
      ''' </summary>
      Public ReadOnly Property CovPeriod As DrfConfigurationProperty
         Get
            Return DirectCast(Properties.Item("CovPeriod"), DrfConfigurationProperty)
         End Get
      End Property

      ''' <summary>
      ''' Change of value min send time property
      ''' </summary>
      Public ReadOnly Property CovMinSendTime As DrfConfigurationProperty
         Get
            Return DirectCast(Properties.Item("CovMinSendTime"), DrfConfigurationProperty)
         End Get
      End Property

      Private m_VariableName As String = String.Empty
      Private m_FormatName As String = String.Empty

      ''' <summary>
      ''' constructor, an identifier must supplied
      ''' </summary>
      Public Sub New(index As Integer)
         MyBase.New(index)
      End Sub

      ''' <summary>
      ''' Used for serialization
      ''' </summary>
      Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
         MyBase.New(info, context)
      End Sub

      ''' <summary>
      ''' The registration and defaults follow the same order as the output resource: properties
      ''' first, then the values 600 and 10.
      ''' </summary>
      Protected Overrides Sub InitializeProperties()
         MyBase.InitializeProperties()

         Properties.Add(New DrfConfigurationProperty(Me, "CovPeriod"))
         Properties.Add(New DrfConfigurationProperty(Me, "CovMinSendTime"))

         CovPeriod.Value = 600
         CovMinSendTime.Value = 10
      End Sub

      Protected Overrides Sub InternalSetupResource()
         MyBase.InternalSetupResource()

         ' The bindings use the same paths as the output resource, but the name comes from the
         ' input component. They are added only when an input status exists at Index.
         If GetCommonVariableName() IsNot Nothing Then
            ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(CovPeriod, String.Format("LonMarkObjects:ProgrammaticName=Program/NetworkVariables:ProgrammaticName={0}/ConfigurationProperties:ProgrammaticName=SCPTmaxSendTime", GetCommonVariableName())))
            ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(CovMinSendTime, String.Format("LonMarkObjects:ProgrammaticName=Program/NetworkVariables:ProgrammaticName={0}/ConfigurationProperties:ProgrammaticName=SCPTminSendTime", GetCommonVariableName())))
         End If

         ' The LON service's program id again qualifies both SCPT formats, and each property is
         ' saved after its format is assigned.
         Dim service = DevicePlatform.Device.GetService(Of Network.Data.Lon.ILonService)()
         CovMinSendTime.Format = New Network.Data.Lon.TypeFormatInfo("SCPTminSendTime", service.ProgramId)
         CovPeriod.Format = New Network.Data.Lon.TypeFormatInfo("SCPTmaxSendTime", service.ProgramId)
         CovMinSendTime.Save()
         CovPeriod.Save()
      End Sub

      ''' <summary>
      ''' Returns the empty string with no platform, Nothing when the HardwareInputCommonComponent
      ''' has no status at Index, and otherwise that status's name.
      ''' </summary>
      Public Function GetCommonVariableName() As String
         Dim name = String.Empty
         If (DevicePlatform IsNot Nothing) Then
            Dim status = DirectCast(DirectCast(DevicePlatform, ShortStackPlatform).DeviceTemplate.GetComponent(GetType(HardwareInputCommonComponent)), HardwareInputCommonComponent).GetHardwareInputStatus(Index)
            If (status IsNot Nothing) Then
               name = status.Name
            Else
               name = Nothing
            End If
         End If
         Return name
      End Function

      Public Function GetCommonVariableFormat() As String
         Dim format = String.Empty
         If (DevicePlatform IsNot Nothing) Then
            ' No check for Nothing is made on the input status, so this expects one to exist at
            ' Index whenever a platform is attached.
            format = DirectCast(DirectCast(DevicePlatform, ShortStackPlatform).DeviceTemplate.GetComponent(GetType(HardwareInputCommonComponent)), HardwareInputCommonComponent).GetHardwareInputStatus(Index).Format
         End If
         Return format
      End Function

   End Class

End Namespace
