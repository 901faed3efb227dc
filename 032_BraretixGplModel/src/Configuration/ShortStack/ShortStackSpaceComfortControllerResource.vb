' Models the space comfort controller resource of a ShortStack device. It holds six configuration
' properties that set the send and receive timing and the send delta of the space temperature and
' unit status variables. InitializeProperties creates them and gives defaults to a new resource.
' InternalSetupResource binds each one to a configuration property path inside the device's
' LonMark object and gives it a data format from the device's program ID. The Get methods look up
' the related network variables in that same object, and ChangeMeasurementSystem switches the
' temperature increment between SI and US formats.
Imports Braretix.Network.Data.Lon
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Platforms.ShortStack

Namespace Configuration.ShortStack
<Serializable()>
<System.ComponentModel.Description("Space Comfort Controller")>
<IncludeInStatistics(True)>
<DefaultResourceMode(ResourceMode.SingleIndex Or ResourceMode.SingleResource Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed Or ResourceMode.Dynamic)>
<Common.ResourceConfigurationInfo("SpaceComfortController")>
Public Class ShortStackSpaceComfortControllerResource
  Inherits ShortStackResource

#Region "Properties"

  ''' <summary>
  ''' Each property fetches the element created in InitializeProperties by its string key, so the
  ''' key here and there must match.
  ''' </summary>
  Public ReadOnly Property SpaceTempInputCovPeriod As DrfConfigurationProperty
    Get
      Return Me.Properties("SpaceTempInputCovPeriod")
    End Get
  End Property

  Public ReadOnly Property SpaceTempOutputCovMinSendTime As DrfConfigurationProperty
    Get
      Return Me.Properties("SpaceTempOutputCovMinSendTime")
    End Get
  End Property

  Public ReadOnly Property SpaceTempOutputCovPeriod As DrfConfigurationProperty
    Get
      Return Me.Properties("SpaceTempOutputCovPeriod")
    End Get
  End Property

  Public ReadOnly Property SpaceTempOutputCovIncrement As DrfConfigurationProperty
    Get
      Return Me.Properties("SpaceTempOutputCovIncrement")
    End Get
  End Property

  Public ReadOnly Property UnitStatusOutputCovMinSendTime As DrfConfigurationProperty
    Get
      Return Me.Properties("UnitStatusOutputCovMinSendTime")
    End Get
  End Property

  Public ReadOnly Property UnitStatusOutputCovPeriod As DrfConfigurationProperty
    Get
      Return Me.Properties("UnitStatusOutputCovPeriod")
    End Get
  End Property

  ''' <summary>
  ''' Reads the LonMark object name from the platform's SetpointConstantComponent. The platform must
  ''' be a ShortStackPlatform, and with no platform the name is empty.
  ''' </summary>
  Public ReadOnly Property LmoName As String
    Get
      If Me.DevicePlatform Is Nothing Then
        Return String.Empty
      Else
        Return CType(CType(Me.DevicePlatform, ShortStackPlatform).DeviceTemplate.GetComponent(GetType(SetpointConstantComponent)), SetpointConstantComponent).LmoName
      End If
    End Get
  End Property

  ''' <summary>
  ''' The variable names below are built on this base: nvoSpaceTemp for output and nviSpaceTemp for
  ''' input, with a fixed nvoUnitStatus for unit status. The queries look variables up by these
  ''' exact programmatic names.
  ''' </summary>
  Public ReadOnly Property SpaceTempVariableName As String
    Get
      Return "SpaceTemp"
    End Get
  End Property

  Public ReadOnly Property SpaceTempOutputVariableName As String
    Get
      Return "nvo" + Me.SpaceTempVariableName
    End Get
  End Property

  Public ReadOnly Property SpaceTempInputVariableName As String
    Get
      Return "nvi" + Me.SpaceTempVariableName
    End Get
  End Property

  Public ReadOnly Property UnitStatusVariableName As String
    Get
      Return "nvoUnitStatus"
    End Get
  End Property

#End Region

#Region "Construction"

  Public Sub New(index As Integer)
    MyBase.New(index)
  End Sub

  Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
    MyBase.New(info, context)
  End Sub

#End Region

  ''' <summary>
  ''' Initializes the resource configuration properties.
  ''' </summary>
  Protected Overrides Sub InitializeProperties()
    ' The base properties are added first, then the six controller properties, so the defaults
    ' below can find them by key.
    MyBase.InitializeProperties()

    Me.Properties.Add(New DrfConfigurationProperty(Me, "SpaceTempInputCovPeriod"))
    Me.Properties.Add(New DrfConfigurationProperty(Me, "SpaceTempOutputCovMinSendTime"))
    Me.Properties.Add(New DrfConfigurationProperty(Me, "SpaceTempOutputCovPeriod"))
    Me.Properties.Add(New DrfConfigurationProperty(Me, "SpaceTempOutputCovIncrement"))
    Me.Properties.Add(New DrfConfigurationProperty(Me, "UnitStatusOutputCovMinSendTime"))
    Me.Properties.Add(New DrfConfigurationProperty(Me, "UnitStatusOutputCovPeriod"))


    ' Defaults go only to a new resource, so an existing one keeps its values;
    ' SpaceTempInputCovPeriod gets no default here.
    If Me.IsNew Then
      Me.SpaceTempOutputCovPeriod.Value = 600
      Me.SpaceTempOutputCovMinSendTime.Value = 10
      Me.SpaceTempOutputCovIncrement.Value = 1
      Me.UnitStatusOutputCovMinSendTime.Value = 10
      Me.UnitStatusOutputCovPeriod.Value = 600

      Me.Save()
    End If
  End Sub

#Region "ResourcesBinding"

  Protected Overrides Sub InternalSetupResource()
    MyBase.InternalSetupResource()

    ' Each binding pairs a property with a query path. For the output period, the path ends in
    ' NetworkVariables:ProgrammaticName=nvoSpaceTemp/ConfigurationProperties:ProgrammaticName=SCPTmaxSendTime
    ' inside the object named by LmoName. The minimum and maximum send times are bound twice, once
    ' per output variable, each through its own property.
    Me.ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(Me.SpaceTempInputCovPeriod,
                                                                               String.Format("LonMarkObjects:ProgrammaticName=""{0}""/NetworkVariables:ProgrammaticName={1}/ConfigurationProperties:ProgrammaticName=SCPTmaxRcvTime", Me.LmoName, Me.SpaceTempInputVariableName)))
    Me.ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(Me.SpaceTempOutputCovMinSendTime,
                                                                              String.Format("LonMarkObjects:ProgrammaticName=""{0}""/NetworkVariables:ProgrammaticName={1}/ConfigurationProperties:ProgrammaticName=SCPTminSendTime", Me.LmoName, Me.SpaceTempOutputVariableName)))
    Me.ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(Me.SpaceTempOutputCovPeriod,
                                                                               String.Format("LonMarkObjects:ProgrammaticName=""{0}""/NetworkVariables:ProgrammaticName={1}/ConfigurationProperties:ProgrammaticName=SCPTmaxSendTime", Me.LmoName, Me.SpaceTempOutputVariableName)))
    Me.ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(Me.SpaceTempOutputCovIncrement,
                                                                               String.Format("LonMarkObjects:ProgrammaticName=""{0}""/NetworkVariables:ProgrammaticName={1}/ConfigurationProperties:ProgrammaticName=SCPTsndDelta", Me.LmoName, Me.SpaceTempOutputVariableName)))
    Me.ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(Me.UnitStatusOutputCovMinSendTime,
                                                                               String.Format("LonMarkObjects:ProgrammaticName=""{0}""/NetworkVariables:ProgrammaticName={1}/ConfigurationProperties:ProgrammaticName=SCPTminSendTime", Me.LmoName, Me.UnitStatusVariableName)))
    Me.ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(Me.UnitStatusOutputCovPeriod,
                                                                               String.Format("LonMarkObjects:ProgrammaticName=""{0}""/NetworkVariables:ProgrammaticName={1}/ConfigurationProperties:ProgrammaticName=SCPTmaxSendTime", Me.LmoName, Me.UnitStatusVariableName)))

    ' DevicePlatform must be set here, because it is used without the Nothing check that LmoName
    ' and the Get methods make. Formats are built against the device's program ID, and the
    ' increment uses the SNVT_temp_p temperature type rather than a time type.
    Dim lonService As ILonService = Me.DevicePlatform.Device.GetService(Of ILonService)()
    Me.SpaceTempInputCovPeriod.Format = New TypeFormatInfo("SCPTmaxRcvTime", lonService.ProgramId)
    Me.SpaceTempOutputCovMinSendTime.Format = New TypeFormatInfo("SCPTminSendTime", lonService.ProgramId)
    Me.SpaceTempOutputCovPeriod.Format = New TypeFormatInfo("SCPTmaxSendTime", lonService.ProgramId)
    Me.SpaceTempOutputCovIncrement.Format = New TypeFormatInfo("SNVT_temp_p", lonService.ProgramId)
    Me.UnitStatusOutputCovMinSendTime.Format = New TypeFormatInfo("SCPTminSendTime", lonService.ProgramId)
    Me.UnitStatusOutputCovPeriod.Format = New TypeFormatInfo("SCPTmaxSendTime", lonService.ProgramId)

    ' Change back the SNVT_Temp_P if we are on US
    If Me.ResourceManager IsNot Nothing AndAlso Me.Project.MeasurementSystem = Network.Data.MeasurementSystem.US Then
      Me.SpaceTempOutputCovIncrement.Format.ChangeToDefaultUS()
    End If
  End Sub

  ''' <summary>
  ''' Each lookup returns Nothing when there is no platform; otherwise it queries the LonMark object
  ''' named by LmoName for a variable by its programmatic name.
  ''' </summary>
  Public Function GetSpaceTempNetworkVariableOutput() As INetworkVariable
    If Me.DevicePlatform Is Nothing Then
      Return Nothing
    Else
      Return CType(Me.DevicePlatform.Device.GetService(Of ILonService)().LonMarkObjects(Me.LmoName).GetObjectFromQuery("NetworkVariables:ProgrammaticName=" + Me.SpaceTempOutputVariableName, False), INetworkVariable)
    End If
  End Function

  Public Function GetSpaceTempNetworkVariableInput() As INetworkVariable
    If Me.DevicePlatform Is Nothing Then
      Return Nothing
    Else
      Return CType(Me.DevicePlatform.Device.GetService(Of ILonService)().LonMarkObjects(Me.LmoName).GetObjectFromQuery("NetworkVariables:ProgrammaticName=" + Me.SpaceTempInputVariableName, False), INetworkVariable)
    End If
  End Function

  Public Function GetUnitStatusNetworkVariableInput() As INetworkVariable
    If Me.DevicePlatform Is Nothing Then
      Return Nothing
    Else
      Return CType(Me.DevicePlatform.Device.GetService(Of ILonService)().LonMarkObjects(Me.LmoName).GetObjectFromQuery("NetworkVariables:ProgrammaticName=" + Me.UnitStatusVariableName, False), INetworkVariable)
    End If
  End Function

#End Region

  Public Overrides Sub ChangeMeasurementSystem(newSystem As Network.Data.MeasurementSystem)
    ' The value is read before the format switch and written back after it, so the increment
    ' carries across the change. The property is then saved and UpdateResourceDrivenUsers runs.
    Dim value As Object = Me.SpaceTempOutputCovIncrement.Value
    If newSystem = Network.Data.MeasurementSystem.US Then
      Me.SpaceTempOutputCovIncrement.Format.ChangeToDefaultUS()
    Else
      Me.SpaceTempOutputCovIncrement.Format.ChangeToDefaultSI()
    End If
    Me.SpaceTempOutputCovIncrement.Value = value
    Me.SpaceTempOutputCovIncrement.Save()

    Me.UpdateResourceDrivenUsers()
  End Sub

End Class
End Namespace
