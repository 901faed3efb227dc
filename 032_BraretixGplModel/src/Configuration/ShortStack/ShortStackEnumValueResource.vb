Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Network.Data.Lon.Standard
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Platforms.ShortStack
Imports Braretix.Shared

Namespace Configuration.ShortStack

  ''' <summary>
  ''' Represents the Enum resource points configuration of a LonWorks device.
  ''' </summary>
  <Serializable(), System.ComponentModel.Description("Enum Value Common"), IncludeInStatistics(False)>
  <DefaultResourceMode(ResourceMode.MultipleIndexes Or ResourceMode.MultipleResources Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed)>
  <ResourceConfigurationInfo("EnumValueCommon")>
  Public Class ShortStackEnumValueCommonResource
    Inherits ShortStackCommonResource

#Region " Properties "

    ''' <summary>
    ''' One group variable carries 27 enum values followed by 27 manual flags, so its fields 0 to 53
    ''' serve 27 points.
    ''' </summary>
    Public Const NumberOfValuesPerGroup = 27

    ''' <summary>
    ''' Gets the maximum delay time between transmission of enum value messages (in seconds).
    ''' </summary>
    ''' <value>Max send time</value>
    Public ReadOnly Property CovPeriod As DrfConfigurationProperty
      Get
        Return Me.Properties("CovPeriod")
      End Get
    End Property

    ''' <summary>
    ''' Gets the minimum time between transmission of enum value messages (in seconds).
    ''' </summary>
    ''' <value>Min delay time</value>
    Public ReadOnly Property CovMinSendTime As DrfConfigurationProperty
      Get
        Return Me.Properties("CovMinSendTime")
      End Get
    End Property

#End Region

#Region " Constructors / Destructor "

    ''' <summary>
    ''' Creates a new instance of <see cref="ShortStackEnumValueCommonResource"/> class.
    ''' </summary>
    ''' <param name="index">the zero-based index to use for this resource.</param>
    Public Sub New(index As Integer)
      MyBase.New(index)
    End Sub

    ''' <summary>
    ''' Creates a new instance of <see cref="ShortStackEnumValueCommonResource"/> class.
    ''' </summary>
    ''' <param name="info">serialization information.</param>
    ''' <param name="context">not used.</param>
    Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
    End Sub


#End Region

#Region " Methods "

    ''' <summary>
    ''' Initializes the properties supported by this resource.
    ''' </summary>
    Protected Overrides Sub InitializeProperties()
      MyBase.InitializeProperties()
      Properties.Add(New DrfConfigurationProperty(Me, "CovPeriod"))
      Properties.Add(New DrfConfigurationProperty(Me, "CovMinSendTime"))
      ' These defaults are set on every initialization. Formats are only assigned later, in
      ' InternalSetupResource.
      CovPeriod.Value = 600
      CovMinSendTime.Value = 10
    End Sub

    Protected Overrides Sub InternalSetupResource()
      MyBase.InternalSetupResource()

      ' Group variables always live in the "Program" LonMark object, whatever name the single
      ' variables use. GetNetworkVariable queries the same object.
      Me.ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(CovPeriod, $"LonMarkObjects:ProgrammaticName=Program/NetworkVariables:ProgrammaticName={GetCommonVariableName()}/ConfigurationProperties:ProgrammaticName=SCPTmaxSendTime"))
      Me.ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(CovMinSendTime, $"LonMarkObjects:ProgrammaticName=Program/NetworkVariables:ProgrammaticName={GetCommonVariableName()}/ConfigurationProperties:ProgrammaticName=SCPTminSendTime"))
      Dim lonService = Me.DevicePlatform.Device.GetService(Of Network.Data.Lon.ILonService)()
      CovMinSendTime.Format = New Network.Data.Lon.TypeFormatInfo("SCPTminSendTime", lonService.ProgramId)
      CovPeriod.Format = New Network.Data.Lon.TypeFormatInfo("SCPTmaxSendTime", lonService.ProgramId)
      ' Both values are saved on every setup, not only when the resource is new.
      CovMinSendTime.Save()
      CovPeriod.Save()
    End Sub

    Public Function GetCommonVariableName() As String
      ' The group index selects a block of 27 one-based point numbers. Index 0 gives "nvoVe01_27"
      ' and index 1 gives "nvoVe28_54".
      Dim minIndex = Me.Index * NumberOfValuesPerGroup + 1
      Dim maxIndex = Me.Index * NumberOfValuesPerGroup + NumberOfValuesPerGroup
      Return $"nvoVe{minIndex:00}_{maxIndex:00}"
    End Function

    ''' <summary>
    ''' The range matches GetCommonVariableName without padding. Index 1 gives
    ''' "UNVT_variable_enum_28to54".
    ''' </summary>
    Public Function GetCommonVariableFormat() As String
      Dim minIndex = Me.Index * NumberOfValuesPerGroup + 1
      Dim maxIndex = Me.Index * NumberOfValuesPerGroup + NumberOfValuesPerGroup
      Return $"UNVT_variable_enum_{minIndex}to{maxIndex}"
    End Function
#End Region

  End Class


  ''' <summary>
  ''' Represents the boolean resource in common mode points configuration of a LonWorks device.
  ''' </summary>
  <Serializable(), System.ComponentModel.Description("Boolean Value Common"), IncludeInStatistics(False)>
  <DefaultResourceMode(ResourceMode.MultipleIndexes Or ResourceMode.MultipleResources Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed)>
  <ResourceConfigurationInfo("BooleanValueCommon")>
  Public Class ShortStackBooleanValueCommonResource
    Inherits ShortStackCommonResource

#Region " Properties "

    ''' <summary>
    ''' A boolean group variable covers 124 points.
    ''' </summary>
    Public Const NumberOfValuesPerGroup = 124

    ''' <summary>
    ''' Gets the maximum delay time between transmission of boolean value messages (in seconds).
    ''' </summary>
    ''' <value>Max send time</value>
    Public ReadOnly Property CovPeriod As DrfConfigurationProperty
      Get
        Return Me.Properties("CovPeriod")
      End Get
    End Property

    ''' <summary>
    ''' Gets the minimum time between transmission of boolean value messages (in seconds).
    ''' </summary>
    ''' <value>Min delay time</value>
    Public ReadOnly Property CovMinSendTime As DrfConfigurationProperty
      Get
        Return Me.Properties("CovMinSendTime")
      End Get
    End Property

#End Region

#Region " Constructors / Destructor "

    ''' <summary>
    ''' Creates a new instance of <see cref="ShortStackBooleanValueCommonResource"/> class.
    ''' </summary>
    ''' <param name="index">the zero-based index to use for this resource.</param>
    Public Sub New(index As Integer)
      MyBase.New(index)
    End Sub

    ''' <summary>
    ''' Creates a new instance of <see cref="ShortStackBooleanValueCommonResource"/> class.
    ''' </summary>
    ''' <param name="info">serialization information.</param>
    ''' <param name="context">not used.</param>
    Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
    End Sub

#End Region

#Region " Methods "

    ''' <summary>
    ''' Initializes the properties supported by this resource.
    ''' </summary>
    Protected Overrides Sub InitializeProperties()
      MyBase.InitializeProperties()
      Properties.Add(New DrfConfigurationProperty(Me, "CovPeriod"))
      Properties.Add(New DrfConfigurationProperty(Me, "CovMinSendTime"))
      CovMinSendTime.Value = 10
      CovPeriod.Value = 600
    End Sub


    Protected Overrides Sub InternalSetupResource()
      MyBase.InternalSetupResource()
      Me.ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(CovPeriod, $"LonMarkObjects:ProgrammaticName=Program/NetworkVariables:ProgrammaticName={GetCommonVariableName()}/ConfigurationProperties:ProgrammaticName=SCPTmaxSendTime"))
      Me.ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(CovMinSendTime, $"LonMarkObjects:ProgrammaticName=Program/NetworkVariables:ProgrammaticName={GetCommonVariableName()}/ConfigurationProperties:ProgrammaticName=SCPTminSendTime"))
      Dim lonService = Me.DevicePlatform.Device.GetService(Of Network.Data.Lon.ILonService)()
      CovMinSendTime.Format = New Network.Data.Lon.TypeFormatInfo("SCPTminSendTime", lonService.ProgramId)
      CovPeriod.Format = New Network.Data.Lon.TypeFormatInfo("SCPTmaxSendTime", lonService.ProgramId)
      CovMinSendTime.Save()
      CovPeriod.Save()
    End Sub

    Public Function GetCommonVariableName() As String
      ' Index 0 gives "nvoVb01_124" and index 1 gives "nvoVb125_248".
      Dim minIndex = Me.Index * NumberOfValuesPerGroup + 1
      Dim maxIndex = Me.Index * NumberOfValuesPerGroup + NumberOfValuesPerGroup
      Return $"nvoVb{minIndex:00}_{maxIndex:00}"
    End Function

    Public Function GetCommonVariableFormat() As String
      ' Index 1 gives "UNVT_variable_bool_125to248".
      Dim minIndex = Me.Index * NumberOfValuesPerGroup + 1
      Dim maxIndex = Me.Index * NumberOfValuesPerGroup + NumberOfValuesPerGroup
      Return $"UNVT_variable_bool_{minIndex}to{maxIndex}"
    End Function

#End Region

  End Class

  ''' <summary>
  ''' Represents the Enum resource point configuration of a LonWorks device.
  ''' </summary>
  <Serializable(), System.ComponentModel.Description("Enum Value"), IncludeInStatistics(True)>
  <DefaultResourceMode(ResourceMode.MultipleIndexes Or ResourceMode.MultipleResources Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed Or ResourceMode.Dynamic)>
  <ResourceConfigurationInfo("EnumValue"), PointTypeId(7)>
  Public Class ShortStackEnumValueResource
    Inherits ShortStackObjectValueResource
    Implements IShortStackCommonResource, ICommonResourceAssociation

#Region " Properties "

    ''' <summary>
    ''' Gets the minimum time between transmission of enum value messages (in seconds).
    ''' </summary>
    ''' <value>Min delay time</value>
    Public Overrides ReadOnly Property CovMinSendTime As DrfConfigurationProperty
      Get
        ' Send times come from the group's common resource. Changing them for one point changes
        ' them for all points in the same group.
        Return GetCommonResource().CovMinSendTime
      End Get
    End Property

    ''' <summary>
    ''' Gets the maximum delay time between transmission of enum value messages (in seconds).
    ''' </summary>
    ''' <value>Max send time</value>
    Public Overrides ReadOnly Property CovPeriod As DrfConfigurationProperty
      Get
        Return GetCommonResource().CovPeriod
      End Get
    End Property


    ''' <summary>
    ''' Gets the output variable name used by this point, in its specific programmatic name format (i.e. nvoVe001_027) inside the common resource array.
    ''' </summary>
    ''' <value>Output variable name.</value>
    Public ReadOnly Property OutputVariableName As String
      Get
        Return GetCommonResource().GetCommonVariableName()
      End Get
    End Property

    ''' <summary>
    ''' Gets the output variable format used by this point, in its specific programmatic format (i.e. UNVT_variable_enum_1to27) inside the common resource array.
    ''' </summary>
    ''' <value>Output variable format.</value>
    Public ReadOnly Property OutputVariableFormat As String
      Get
        Return GetCommonResource().GetCommonVariableFormat()
      End Get
    End Property

    ''' <summary>
    ''' Gets the value type handled by this resource.
    ''' </summary>
    ''' <value>The value type handled by this resource.</value>
    Public Overrides ReadOnly Property ValueType As ModifiableValueType
      Get
        Return ModifiableValueType.[Enum]
      End Get
    End Property
#End Region

#Region " Constructors / Destructor "

    ''' <summary>
    ''' Creates a new instance of <see cref="ShortStackEnumValueResource"/> class.
    ''' </summary>
    ''' <param name="index">the zero-based index to use for this resource.</param>
    Public Sub New(index As Integer)
      MyBase.New(index)
    End Sub

    ''' <summary>
    ''' Creates a new instance of <see cref="ShortStackEnumValueResource"/> class.
    ''' </summary>
    ''' <param name="info">serialization information.</param>
    ''' <param name="context">not used.</param>
    Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
    End Sub

#End Region

#Region " Methods "


    ''' <summary>
    ''' Initializes the properties supported by this resource.
    ''' </summary>
    Protected Overrides Sub InitializeProperties()
      MyBase.InitializeProperties()
      ' Enum default values are stored as signed 8-bit integers.
      DefaultValue.Type = ScalarPropertyType.SignedInteger8Bits
    End Sub

    ''' <summary>
    ''' The shared group resource is configured before this point's own configuration.
    ''' </summary>
    Protected Overrides Sub InternalConfigureDevice(platform As Platforms.Platform)
      GetCommonResource().ConfigureDevice(platform)
      MyBase.InternalConfigureDevice(platform)
    End Sub

    Protected Overrides Sub InternalSetupResource()
      MyBase.InternalSetupResource()
      ' Only a point with a valid index is tied to its group, so the group is kept alongside the
      ' points that use it.
      If Index >= 0 Then
        Me.ResourceManager.AddRelation(Me, GetCommonResource(), ResourceRelationshipType.Association)
      End If
    End Sub

    Friend Function GetCommonResource() As ShortStackEnumValueCommonResource
      ' The group is the point index divided by 27, rounded down. Point 30 belongs to group 1,
      ' which serves points 28 to 54.
      Return CType(Me.ResourceManager.CreateInactiveResource(GetType(ShortStackEnumValueCommonResource), Me.Index \ ShortStackEnumValueCommonResource.NumberOfValuesPerGroup), ShortStackEnumValueCommonResource)
    End Function

    Private Function GetCommonResourceName() As String Implements ICommonResourceAssociation.GetCommonResourceName
      Return GetCommonResource.GetCommonVariableName()
    End Function
    ''' <summary>
    ''' Updates the network variable value.
    ''' </summary>
    ''' <param name="value">the value to write.</param>
    ''' <param name="modeIsManual">the manual mode state.</param>
    Public Overrides Sub Write(value As Double, modeIsManual As Boolean)
      ShortStackObjectResourceModifyHelper.Write(CType(DevicePlatform, ShortStackPlatform), Me, value, modeIsManual)
    End Sub

    ''' <summary>
    ''' Reads the value from the network variable associated to this resource.
    ''' </summary>
    ''' <param name="forceRefresh">indicates if the value has to be refreshed from the device, or the memory cache is ok.</param>    
    ''' <returns>the value associated to this resource.</returns>
    ''' <remarks>
    ''' The most common use is to read the value from the registered network variable configuration contained
    ''' in the EEPROM of a LonWorks device. However, in some cases, it can retrieve directly the value from the device.
    ''' If the value is not customized according to the registered network variable configuration (like for an NCI's Nv_time for example) 
    ''' , it must be overriden.     
    ''' </remarks>
    Public Overrides Function Read(forceRefresh As Boolean) As Object
      Dim networkVariable = GetNetworkVariable()
      If forceRefresh Then
        networkVariable.Refresh()
      End If
      ' The value field is the position within the group. Point 30 reads field 30 Mod 27 = 3.
      Dim valueIndex = Me.Index Mod ShortStackEnumValueCommonResource.NumberOfValuesPerGroup
      Return CType(networkVariable.RootFieldNode.Nodes(valueIndex), TreeNodeBase).Value
    End Function

    ''' <summary>
    ''' Indicates if the current output (i.e network variable) is in manual mode.
    ''' </summary>
    ''' <param name="forceRefresh">indicates if the mode has to be refreshed from the device, or the memory cache is ok.</param>
    ''' <returns>true if manual mode is enabled, false otherwise.</returns>
    Public Overrides Function IsManual(forceRefresh As Boolean) As Boolean
      Dim networkVariable = GetNetworkVariable()
      If forceRefresh Then
        networkVariable.Refresh()
      End If
      ' Mod binds tighter than +, so the flag sits 27 fields after the value. Point 30 reads field
      ' 3 + 27 = 30.
      Dim valueIndex = Me.Index Mod ShortStackEnumValueCommonResource.NumberOfValuesPerGroup + ShortStackEnumValueCommonResource.NumberOfValuesPerGroup
      Return Convert.ToBoolean(CType(networkVariable.RootFieldNode.Nodes(valueIndex), TreeNodeBase).Value)
    End Function

    ''' <summary>
    ''' Gets the network variable associated to this resource.
    ''' </summary>
    ''' <returns>the network variable.</returns>
    Public Overrides Function GetNetworkVariable() As Network.Data.Lon.INetworkVariable
      Dim lonService = Me.DevicePlatform.Device.GetService(Of Network.Data.Lon.ILonService)()
      ' The variable is found by its group name and given the group's enum layout on every call.
      ' Only then do the field indexes used by Read, IsManual and GetValueNode line up.
      Dim result As Network.Data.Lon.INetworkVariable = CType(CType(lonService.LonMarkObjects("Program"), Network.Data.Lon.ILonObject).GetObjectFromQuery("NetworkVariables:ProgrammaticName=" & OutputVariableName, False), Network.Data.Lon.INetworkVariable)
      result.ChangeFormat(New Network.Data.Lon.TypeFormatInfo(OutputVariableFormat, CType(-1, Network.Data.Lon.Drf.FileScope), lonService.ProgramId))
      Return result
    End Function

    Private Function GetValueNode() As Network.Data.Lon.Drf.TreeNodeBase Implements IShortStackCommonResource.GetValueNode
      ' This is the same field Read uses, but it is taken without refreshing from the device.
      Return DirectCast(GetNetworkVariable(), ILonDataObject).RootFieldNode.Nodes(Me.Index Mod ShortStackEnumValueCommonResource.NumberOfValuesPerGroup)
    End Function


#End Region

  End Class

End Namespace
