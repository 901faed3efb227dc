Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Network.Data.Lon.Drf

Namespace Configuration.ShortStack
  ''' <summary>
  ''' The <see cref="ShortStackNetworkVariableInputResource"/> class is used to manage the configuration of a 
  ''' LonWorks network variable input. It allows the device program to store a SNVT value which will be read by other network variables.
  ''' </summary>
  <Serializable(), System.ComponentModel.Description("Network Variable Input"), IncludeInStatistics(True)>
  <DefaultResourceMode(ResourceMode.MultipleIndexes Or ResourceMode.MultipleResources Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed Or ResourceMode.Dynamic)>
  <ResourceConfigurationInfo("NetworkVariableInput"), PointTypeId(1)>
  Public Class ShortStackNetworkVariableInputResource
    Inherits ShortStackNetworkVariableResource

#Region " Properties "

    ''' <summary>
    ''' Gets the SNVT name used for this resource.
    ''' </summary>
    ''' <value>The SNVT name used for this resource.</value>
    Public Overrides ReadOnly Property VariableName As String
      Get
        ' Index is zero-based but the name is one-based and at least two digits wide. Index 0
        ' gives "nviFP01" and index 11 gives "nviFP12".
        Return $"nviFP{Index + 1:00}"
      End Get
    End Property

    ''' <summary>
    ''' Gets the LonMark object programmatic name where the network variable is configured.
    ''' </summary>
    ''' <value>The LonMark object programmatic name.</value>
    Public Overrides ReadOnly Property LmoName As String
      Get
        ' "Program" is used when there is no platform yet, or when the input component leaves its
        ' LonMark object name empty.
        Dim result = "Program"
        If DevicePlatform IsNot Nothing Then
          Dim device = CType(CType(DevicePlatform, Platforms.ShortStack.ShortStackPlatform).DeviceTemplate.GetComponent(GetType(Platforms.ShortStack.NetworkVariableInputComponent)), Platforms.ShortStack.LonworksCustomizableComponent)
          If Not String.IsNullOrEmpty(device.LmoName) Then
            result = device.LmoName
          End If
        End If
        Return result
      End Get
    End Property


    ''' <summary>
    ''' Gets the maximum receive timer in seconds.
    ''' </summary>
    ''' <value>Maximum Receive Time, in seconds.</value>
    Public ReadOnly Property CovPeriod As DrfConfigurationProperty
      Get
        Return Me.Properties("CovPeriod")
      End Get
    End Property

    ''' <summary>
    ''' Gets the default output value.
    ''' </summary>
    ''' <value>Default Output.</value>
    Public ReadOnly Property DefaultOutput As DrfConfigurationProperty
      Get
        Return Me.Properties("DefaultOutput")
      End Get
    End Property

    ''' <summary>
    ''' Gets or sets the current operating mode of the network variable. This can be either none (not bound or bound 
    ''' to anothe network variable), polled or SCPT clock sampling.
    ''' </summary>
    ''' <value>The network variable input mode.</value>
    Public Shadows ReadOnly Property Mode As EnumerationProperty(Of ShortStackNetworkVariableInputMode)
      Get
        Return Properties("Mode")
      End Get
    End Property

    ''' <summary>
    ''' Gets the usage of the network variable.
    ''' </summary>
    ''' <value>The usage type.</value>
    Public Shadows ReadOnly Property Usage As DrfConfigurationProperty
      Get
        Return Properties("Usage")
      End Get
    End Property

#End Region

#Region " Constructors / Destructor "

    ''' <summary>
    ''' Creates a new instance of <see cref="ShortStackNetworkVariableInputResource"/> class.
    ''' </summary>
    ''' <param name="index">the zero-based index to use for this resource.</param>
    Public Sub New(index As Integer)
      MyBase.New(index)
    End Sub

    ''' <summary>
    ''' Creates a new instance of <see cref="ShortStackNetworkVariableInputResource"/> class.
    ''' </summary>
    ''' <param name="info">serialization information.</param>
    ''' <param name="context">not used.</param>
    Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
    End Sub


#End Region

#Region " Methods "

    ''' <summary>
    ''' Base properties are added first. The properties added here are looked up by name through the
    ''' accessors above, so the names must match exactly.
    ''' </summary>
    Protected Overrides Sub InitializeProperties()
      MyBase.InitializeProperties()
      Properties.Add(New DrfConfigurationProperty(Me, "CovPeriod"))
      Properties.Add(New EnumerationProperty(Of ShortStackNetworkVariableInputMode)(Me, "Mode", 1))
      Properties.Add(New DrfConfigurationProperty(Me, "DefaultOutput"))
      Properties.Add(New DrfConfigurationProperty(Me, "Usage"))
      ' Mode is only a local setting. It decides the Usage bytes and whether DefaultOutput is
      ' written, and it is kept out of the binary stream.
      Mode.IncludeInBinaryStream = False
    End Sub

    ''' <summary>
    ''' Setups this resource.
    ''' </summary>
    Protected Overrides Sub InternalSetupResource()
      MyBase.InternalSetupResource()
      ' The binding paths are built once, from LmoName and VariableName as they are at setup.
      ' CovPeriod on an input maps to SCPTmaxRcvTime, not to a send time.
      Me.ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(CovPeriod, $"LonMarkObjects:ProgrammaticName=""{LmoName}""/NetworkVariables:ProgrammaticName={VariableName}/ConfigurationProperties:ProgrammaticName=SCPTmaxRcvTime"))
      Me.ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(DefaultOutput, $"LonMarkObjects:ProgrammaticName=""{LmoName}""/NetworkVariables:ProgrammaticName={VariableName}/ConfigurationProperties:ProgrammaticName=SCPTdefOutput"))
      Me.ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(Usage, $"LonMarkObjects:ProgrammaticName=""{LmoName}""/NetworkVariables:ProgrammaticName={VariableName}/ConfigurationProperties:ProgrammaticName=SCPTnvUsage"))
      CovPeriod.Format = New Network.Data.Lon.TypeFormatInfo("SCPTmaxRcvTime")
      Usage.Format = New Network.Data.Lon.TypeFormatInfo("SCPTnvUsage")
      ' DefaultOutput holds a value of the variable's own type, so it takes a clone of the
      ' variable format. OnNetworkVariableFormatChanged re-clones it when the type changes.
      DefaultOutput.Format = Format.Clone()

      ' Formats are assigned above before any value is set. Defaults are applied and saved only
      ' for a new resource, so a loaded resource keeps its stored values.
      If IsNew Then
        CovPeriod.Value = 0
        MyBase.Save()
      End If
    End Sub

    ''' <summary>
    ''' Called when the format associated to the network variable assigned to this resource changed.
    ''' </summary>
    ''' <param name="oldFormat">the old format.</param>
    ''' <param name="newFormat">the new format.</param>
    Protected Overrides Sub OnNetworkVariableFormatChanged(oldFormat As Network.Data.Lon.TypeFormatInfo, newFormat As Network.Data.Lon.TypeFormatInfo)
      ' oldFormat is not needed. DefaultOutput simply follows the new type.
      DefaultOutput.Format = newFormat.Clone()
    End Sub

    ''' <summary>
    ''' Notifies the property changes related to the network variable value.
    ''' </summary>
    Public Sub NotifyNetworkVariableValueChanged()
      ' Observers of "MemoryValue" are told to re-read the value. No value is written here.
      Me.NotifyPropertyChanged(New PropertyChangedEventArgs(Me, "MemoryValue"))
    End Sub

    ''' <summary>
    ''' Sets the data to write according to the specified configuration property.    
    ''' </summary>
    ''' <param name="configurationProperty">the target configuration property.</param>
    ''' <param name="resourceProperty">the source resource property that holds the data to write.</param>
    ''' <remarks>This method will be called for each configuration to write to the device. It allows to customize each byte written
    ''' to the configuration properties.</remarks>
    Public Overrides Sub SetConfigurationPropertyDataToWrite(configurationProperty As Network.Data.Lon.IConfigurationProperty, resourceProperty As ResourceProperty)
      ' Usage is rebuilt from Mode just before it is written. Node 0 is 1 when the resource has
      ' users and 0 otherwise. Node 1 is 0 when Bound and 1 in either sampling mode. Any other
      ' mode leaves both nodes as they are but still saves them. The base call always runs
      ' afterwards, so it sees the updated Usage.
      If resourceProperty Is Usage Then
        Select Case Mode.Value
          Case ShortStackNetworkVariableInputMode.StandardNvi
            CType(Usage.ValueNode.Nodes(0), TreeNodeBase).Value = IIf(ResourceUsers.Count > 0, &H1, &H0)
            CType(Usage.ValueNode.Nodes(1), TreeNodeBase).Value = &H0
          Case ShortStackNetworkVariableInputMode.StandardNci, ShortStackNetworkVariableInputMode.ApplicationSpecificNci
            CType(Usage.ValueNode.Nodes(0), TreeNodeBase).Value = IIf(ResourceUsers.Count > 0, &H1, &H0)
            CType(Usage.ValueNode.Nodes(1), TreeNodeBase).Value = &H1
          Case Else
        End Select
        Usage.Save()
      End If
      MyBase.SetConfigurationPropertyDataToWrite(configurationProperty, resourceProperty)
    End Sub

    ''' <summary>
    ''' Indicates if the specified configuration property binding is valid on the given
    ''' target device or not.
    ''' </summary>
    ''' <param name="binding">the binding to verify.</param>
    ''' <returns>true if the binding can be applied to the target device, false otherwise.</returns>
    Public Overrides Function IsConfigurationPropertyBindingValid(binding As ConfigurationPropertyBindingInfo) As Boolean
      ' DefaultOutput is written to the device only in Bound mode. Every other binding is decided
      ' by the base class.
      If ReferenceEquals(binding.ResourceProperty, DefaultOutput) Then
        Select Case Mode.Value
          Case ShortStackNetworkVariableInputMode.StandardNvi
            Return True
          Case Else
            Return False
        End Select
      Else
        Return MyBase.IsConfigurationPropertyBindingValid(binding)
      End If
    End Function

    ''' <summary>
    ''' Handles the change of value for a given resource property.
    ''' </summary>
    ''' <param name="e">the <see cref="ResourcePropertyChangedEventArgs"/> object that contains the event data.</param>
    Protected Overrides Sub OnResourcePropertyChanged(e As ResourcePropertyChangedEventArgs)
      ' Switching to clock or poll sampling resets CovPeriod to 0. Switching to Bound keeps the
      ' current CovPeriod.
      MyBase.OnResourcePropertyChanged(e)
      If ReferenceEquals(e.Property, Mode) Then
        Select Case Mode.Value
          Case ShortStackNetworkVariableInputMode.StandardNci, ShortStackNetworkVariableInputMode.ApplicationSpecificNci
            CovPeriod.Value = 0
          Case Else
        End Select
      End If
    End Sub

#End Region

  End Class

  ''' <summary>
  ''' The <see cref="ShortStackNetworkVariableOutputResource"/> class is used to manage the configuration of a 
  ''' LonWorks network variable output.
  ''' It allows the device program to update a SNVT value which will be read by other network variables.
  ''' </summary>
  <Serializable(), System.ComponentModel.Description("Network Variable Output"), IncludeInStatistics(True)>
  <DefaultResourceMode(ResourceMode.MultipleIndexes Or ResourceMode.MultipleResources Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed Or ResourceMode.Dynamic)>
  <ResourceConfigurationInfo("NetworkVariableOutput"), PointTypeId(2)>
  Public Class ShortStackNetworkVariableOutputResource
    Inherits ShortStackNetworkVariableResource

#Region " Properties "

    ''' <summary>
    ''' Gets the SNVT name used for this resource.
    ''' </summary>
    ''' <value>The SNVT name used for this resource.</value>
    Public Overrides ReadOnly Property VariableName As String
      Get
        ' The output name follows the same one-based rule: index 0 gives "nvoFP01".
        Return $"nvoFP{Index + 1:00}"
      End Get
    End Property

    ''' <summary>
    ''' Gets the LonMark object programmatic name where the network variable is configured.
    ''' </summary>
    ''' <value>The LonMark object programmatic name.</value>
    Public Overrides ReadOnly Property LmoName As String
      Get
        Dim result = "Program"
        If DevicePlatform IsNot Nothing Then
          Dim device = CType(CType(DevicePlatform, Platforms.ShortStack.ShortStackPlatform).DeviceTemplate.GetComponent(GetType(Platforms.ShortStack.NetworkVariableOutputComponent)), Platforms.ShortStack.LonworksCustomizableComponent)
          If Not String.IsNullOrEmpty(device.LmoName) Then
            result = device.LmoName
          End If
        End If
        Return result
      End Get
    End Property

    ''' <summary>
    ''' Gets the heartbeat delay (in seconds).
    ''' </summary>
    ''' <value>Heartbeat delay</value>
    Public ReadOnly Property CovPeriod As DrfConfigurationProperty
      Get
        Return Me.Properties("CovPeriod")
      End Get
    End Property

    ''' <summary>
    ''' Gets the COV minimum send time in seconds.
    ''' </summary>
    ''' <value>COV minimum time.</value>
    Public ReadOnly Property CovMinSendTime As DrfConfigurationProperty
      Get
        Return Me.Properties("CovMinSendTime")
      End Get
    End Property


    ''' <summary>
    ''' Gets the COV increment (send delta).
    ''' </summary>
    ''' <value>COV increment.</value>
    Public ReadOnly Property CovIncrement As DrfConfigurationProperty
      Get
        Return Me.Properties("CovIncrement")
      End Get
    End Property

#End Region

#Region " Constructors / Destructor "

    ''' <summary>
    ''' Creates a new instance of <see cref="ShortStackNetworkVariableOutputResource"/> class.
    ''' </summary>
    ''' <param name="index">the zero-based index to use for this resource.</param>
    Public Sub New(index As Integer)
      MyBase.New(index)
    End Sub

    ''' <summary>
    ''' Creates a new instance of <see cref="ShortStackNetworkVariableOutputResource"/> class.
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
      Properties.Add(New DrfConfigurationProperty(Me, "CovIncrement"))
    End Sub

    ''' <summary>
    ''' Setups this resource.
    ''' </summary>
    Protected Overrides Sub InternalSetupResource()
      MyBase.InternalSetupResource()
      ' These paths spell out the name instead of using VariableName. They must stay identical to
      ' VariableName, or the bindings will point at a different variable.
      Me.ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(CovPeriod, $"LonMarkObjects:ProgrammaticName=""{LmoName}""/NetworkVariables:ProgrammaticName=nvoFP{Index + 1:00}/ConfigurationProperties:ProgrammaticName=SCPTmaxSendTime"))
      Me.ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(CovMinSendTime, $"LonMarkObjects:ProgrammaticName=""{LmoName}""/NetworkVariables:ProgrammaticName=nvoFP{Index + 1:00}/ConfigurationProperties:ProgrammaticName=SCPTminSendTime"))
      Me.ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(CovIncrement, $"LonMarkObjects:ProgrammaticName=""{LmoName}""/NetworkVariables:ProgrammaticName=nvoFP{Index + 1:00}/ConfigurationProperties:ProgrammaticName=SCPTsndDelta"))

      ' Unlike LmoName, this needs DevicePlatform and its Device to be set. The service is used
      ' only for its ProgramId.
      Dim lonService = Me.DevicePlatform.Device.GetService(Of Network.Data.Lon.ILonService)()
      CovMinSendTime.Format = New Network.Data.Lon.TypeFormatInfo("SCPTminSendTime", lonService.ProgramId)
      CovPeriod.Format = New Network.Data.Lon.TypeFormatInfo("SCPTmaxSendTime", lonService.ProgramId)
      ' The increment format depends on Format, so Format must already be set at this point.
      AssignCovIncrementFormat()

      ' New outputs default to a 600 s heartbeat, a 10 s minimum send time and a zero increment.
      ' Loaded outputs keep their saved values.
      If IsNew Then
        CovPeriod.Value = 600
        CovMinSendTime.Value = 10
        CovIncrement.Value = 0
        MyBase.Save()
      End If
    End Sub

    ''' <summary>
    ''' Called when the format associated to the network variable assigned to this resource changed.
    ''' </summary>
    ''' <param name="oldFormat">the old format.</param>
    ''' <param name="newFormat">the new format.</param>
    Protected Overrides Sub OnNetworkVariableFormatChanged(oldFormat As Network.Data.Lon.TypeFormatInfo, newFormat As Network.Data.Lon.TypeFormatInfo)
      ' For a scalar type, the increment value is captured before the format is replaced and then
      ' re-applied to the new format. If the new type cannot take that value, the exception is
      ' swallowed and the value is left as the new format gives it. A structured type just takes a
      ' clone of the format, and the previous increment is dropped.
      If Not Format.TypeRootNode.IsStructure Then
        Dim covIncrementValue = CovIncrement.Value
        AssignCovIncrementFormat()
        Try
          CovIncrement.Value = covIncrementValue
          CovIncrement.Save()
        Catch ex As System.Exception
          'Can throw an exception if the copy is not possible.
        End Try
      Else
        CovIncrement.Format = Format.Clone()
      End If
    End Sub

    ''' <summary>
    ''' Assigns a format instance to avoid format validation before assigning new value.
    ''' The value has to be assign to a property child before assigning the format.
    ''' </summary>
    Private Sub AssignCovIncrementFormat()
      ' With no Format, the increment format is left unchanged.
      If Format IsNot Nothing Then
        ' The type name is matched without regard to case. An increment is a temperature
        ' difference, so in US units it needs the differential format, not an absolute Fahrenheit
        ' one. A 1 °C step is a 1.8 °F difference, not 33.8 °F. The format's name tells its units
        ' (a "#US" format), as its conversion does: a loaded output is set up while the project
        ' opens, before the catalog that holds the conversions is loaded.
        If Format.TypeName.ToLower.StartsWith("snvt_temp") AndAlso Format.FormatName.ToLower.Contains("#us") Then
          'If the format starts by "snvt_temp", it means that it is a temperature format.
          ' If the measurement system is "US", that means that we must use the "us_diff"
          'format message. 
          CovIncrement.Format = New Network.Data.Lon.TypeFormatInfo(Format.TypeName & "#US_diff")
        Else
          CovIncrement.Format = Format.Clone()
        End If
      End If
    End Sub

    ''' <summary>
    ''' After the type changes, the configuration properties are written to the device at once.
    ''' DevicePlatform must be a ShortStackPlatform for this cast.
    ''' </summary>
    Public Overrides Sub SetType()
      MyBase.SetType()
      WriteConfigurationProperties(CType(DevicePlatform, Platforms.ShortStack.ShortStackPlatform))
    End Sub
#End Region

  End Class

End Namespace
