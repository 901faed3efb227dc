' Configures one smart button as a resource whose live values sit inside a shared network variable
' owned by a common status resource. Setup associates the button with that common resource, and
' the button's COV timing properties are read straight from it. Read and IsManual fetch the shared
' variable, reformat it to the common resource's type, and pick this button's field by folding the
' button index into the common resource's group. Write goes to a shared modify helper, and a
' measurement-system change keeps option bit 4 matching metric.
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Platforms.ShortStack
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Info
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Collections

Namespace Configuration.ShortStack

<Serializable()> _
<System.ComponentModel.Description("Smart Button")> _
<DefaultResourceMode(ResourceMode.MultipleIndexes Or ResourceMode.MultipleResources Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed)>
<ResourceConfigurationInfo("SmartButton")>
Public Class ShortStackSmartButtonResource
    Inherits ShortStackObjectResource
    Implements INetworkVariableModifiableValue, ISynchronizationManagerResource

  Public Const IndexOffsetMultiplier As Integer = 100

  Public Const SpaceTemperatureOffset = 1
  Public Const DigitalInput1Offset = 5
  Public Const DigitalInput2Offset = 6
  Public Const DigitalInput3Offset = 7
  Public Const DigitalInput4Offset = 8

#Region "Configuration Properties"

  Public ReadOnly Property Offset() As ScalarWithUnitsProperty
    Get
      Return CType(Properties("Offset"), ScalarWithUnitsProperty)
    End Get
  End Property

  Public ReadOnly Property SetpointMinValue() As ScalarWithUnitsProperty
    Get
      Return CType(Properties("SetpointMinValue"), ScalarWithUnitsProperty)
    End Get
  End Property

  Public ReadOnly Property SetpointMaxValue() As ScalarWithUnitsProperty
    Get
      Return CType(Properties("SetpointMaxValue"), ScalarWithUnitsProperty)
    End Get
  End Property

  Public ReadOnly Property Timeout() As ScalarWithUnitsProperty
    Get
      Return CType(Properties("Timeout"), ScalarWithUnitsProperty)
    End Get
  End Property

  Public ReadOnly Property Options As BitFieldProperty
    Get
      Return CType(Properties("Options"), BitFieldProperty)
    End Get
  End Property

  Public ReadOnly Property ObjectType As ScalarProperty
    Get
      Return CType(Properties("ObjectType"), ScalarProperty)
    End Get
  End Property

  ''' <summary>
  ''' COV timing is not stored on the button; both COV properties belong to the common resource, so
  ''' edits made through them land there.
  ''' </summary>
  Public ReadOnly Property CovPeriod As DrfConfigurationProperty
    Get
      Return GetCommonResource.CovPeriod
    End Get
  End Property

  Public ReadOnly Property CovMinSendTime As DrfConfigurationProperty
    Get
      Return GetCommonResource.CovMinSendTime
    End Get
  End Property

#End Region

  Public Sub New(index As Integer)
    MyBase.New(index)
  End Sub

  ' For serialization purposes only
  Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
    MyBase.New(info, context)
  End Sub

  Protected Overrides Sub InitializeProperties()
    Properties.Add(New ScalarWithUnitsProperty(Me, "Offset", ScalarPropertyType.Real32Bits, EngineeringUnits.DeltaDegreesFahrenheit))
    Properties.Add(New ScalarWithUnitsProperty(Me, "SetpointMinValue", ScalarPropertyType.Real32Bits, EngineeringUnits.DeltaDegreesFahrenheit))
    Properties.Add(New ScalarWithUnitsProperty(Me, "SetpointMaxValue", ScalarPropertyType.Real32Bits, EngineeringUnits.DeltaDegreesFahrenheit))
    Properties.Add(New BitFieldProperty(Me, "Options", 8))
    ' Timeout is declared in hours, then switched to seconds before the default of 15 is assigned,
    ' so that default is set against seconds.
    Properties.Add(New ScalarWithUnitsProperty(Me, "Timeout", ScalarPropertyType.UnsignedInteger32Bits, EngineeringUnits.Hours))
    Properties.Add(New ScalarProperty(Me, "ObjectType", ScalarPropertyType.UnsignedInteger8Bits))
    ' ObjectType stays a property but is left out of the binary stream.
    ObjectType.IncludeInBinaryStream = False
    Timeout.Units = UnitsManager.GetUnit(EngineeringUnits.Seconds)
    Timeout.Value = 15
    Save()
  End Sub

  Protected Overrides Sub InternalSetupResource()
    MyBase.InternalSetupResource()

    ' Only a newly created button takes its metric option from the project; later changes arrive
    ' through ChangeMeasurementSystem.
    If IsNew Then
      Options.Value(4).Value = (Project.MeasurementSystem = Network.Data.MeasurementSystem.Metric)
      Save()
    End If

    ' Stub copies made for the synchronization manager, and buttons with a negative index, are
    ' kept out of the relation graph and never trigger device configuration.
    If Not m_IsStub AndAlso Me.Index >= 0 Then
      Dim commonResource = GetCommonResource()

      ResourceManager.AddRelation(Me, commonResource, ResourceRelationshipType.Association)

      ' Device configuration runs only for a new button, and only when the common resource is the
      ' ShortStack status type; other implementations are just associated.
      If IsNew AndAlso TypeOf commonResource Is ShortStackNetworkVariableStatusResource Then
        CType(commonResource, ShortStackNetworkVariableStatusResource).ConfigureDeviceAsync(DevicePlatform)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Resolves the shared output variable under the device's Program object by its programmatic
  ''' name, then reformats it to the common resource's type (first file scope, this device's program
  ''' id) so its root field nodes follow that layout for Read and IsManual to index.
  ''' </summary>
  Public Function GetCommonNetworkVariable() As Network.Data.Lon.INetworkVariable
    Dim lonService = DevicePlatform.Device.GetService(Of Network.Data.Lon.ILonService)()
    Dim var = CType(CType(lonService.LonMarkObjects("Program"), Network.Data.Lon.ILonObject).GetObjectFromQuery("NetworkVariables:ProgrammaticName=" & CommonOutputVariableName, False), Network.Data.Lon.INetworkVariable)
    CType(var, Network.Data.Lon.ILonDataObject).ChangeFormat(New Network.Data.Lon.TypeFormatInfo(GetCommonResource.GetCommonVariableFormat(), Network.Data.Lon.Drf.FileScope.First, lonService.ProgramId))
    Return var
  End Function

  ''' <summary>
  ''' A new helper is made on each call, so the common resource is looked up afresh every time
  ''' rather than cached.
  ''' </summary>
  Private Function GetCommonResource() As INetworkVariableStatusResource
    Return (New ShortStackNetworkVariableStatusHelper).GetNetworkVariableStatusResource(Me)
  End Function

  Public ReadOnly Property CommonOutputVariableName As String
    Get
      Return GetCommonResource().GetCommonVariableName
    End Get
  End Property

  Public Function IsManual(forceRefresh As Boolean) As Boolean Implements INetworkVariableModifiableValue.IsManual
    Dim nv = GetCommonNetworkVariable()
    If forceRefresh Then
      CType(nv, Network.Data.Lon.ILonDataObject).Refresh()
    End If

    ' The slot is Index modulo the smaller of the platform's button limit and the group size, and
    ' each slot spans one field per SmartButtonNetworkValueType member; e.g. group size 4, limit
    ' 8, Index 6 gives divisor 4, slot 2, field 2 × (member count) + 4 + NetworkValueType.
    Dim revisedIndex As Integer = Math.Min(DevicePlatform.GetMaximumNumberOfResource(Me.GetType()), GetCommonResource.NumberOfValuesPerNV)
    Dim singleResourceIndex = Me.Index Mod revisedIndex
    singleResourceIndex *= SmartButtonNetworkValueType.GetValues(GetType(SmartButtonNetworkValueType)).Length
    singleResourceIndex += GetCommonResource.NumberOfValuesPerNV + NetworkValueType

    Return CType(CType(nv, Network.Data.Lon.ILonDataObject).RootFieldNode.Nodes(singleResourceIndex), ObjectProperty).Value
  End Function

  Public Function Read(forceRefresh As Boolean) As Object Implements INetworkVariableModifiableValue.Read
    Dim nv = GetCommonNetworkVariable()
    If forceRefresh Then
      CType(nv, Network.Data.Lon.ILonDataObject).Refresh()
    End If

    ' Same slot arithmetic as IsManual without the NumberOfValuesPerNV shift: Index 6 with a
    ' divisor of 4 gives field 2 × (member count) + NetworkValueType.
    Dim revisedIndex As Integer = Math.Min(DevicePlatform.GetMaximumNumberOfResource(Me.GetType()), GetCommonResource.NumberOfValuesPerNV)
    Dim singleResourceIndex = Me.Index Mod revisedIndex
    singleResourceIndex *= SmartButtonNetworkValueType.GetValues(GetType(SmartButtonNetworkValueType)).Length
    singleResourceIndex += NetworkValueType
    Return CType(CType(nv, Network.Data.Lon.ILonDataObject).RootFieldNode.Nodes(singleResourceIndex), ObjectProperty).Value
  End Function

  ''' <summary>
  ''' Temperature is the only numeric value type; every other SmartButtonNetworkValueType is treated
  ''' as Boolean.
  ''' </summary>
  Public ReadOnly Property ValueType() As ModifiableValueType Implements INetworkVariableModifiableValue.ValueType
    Get
      Dim modifiableType As ModifiableValueType
      If NetworkValueType = SmartButtonNetworkValueType.Temperature Then
        modifiableType = ModifiableValueType.Numeric
      Else
        modifiableType = ModifiableValueType.Boolean
      End If

      Return modifiableType
    End Get
  End Property

  ''' <summary>
  ''' The shared helper does the writing with this button and its device platform; modeIsManual is
  ''' forwarded unchanged.
  ''' </summary>
  Public Sub Write(value As Double, modeIsManual As Boolean) Implements INetworkVariableModifiableValue.Write
    ShortStackObjectResourceModifyHelper.Write(Me.DevicePlatform, Me, value, modeIsManual)
  End Sub

#Region "Synchronization Manager"

  ''' <summary>
  ''' NonSerialized, so a deserialized button is not a stub until
  ''' SetupSynchronizationManagerResource is called again.
  ''' </summary>
  <NonSerialized()>
  Private m_IsStub As Boolean

  ''' <summary>
  ''' Must run before InternalSetupResource for the stub to be kept out of relations and device
  ''' configuration.
  ''' </summary>
  Public Sub SetupSynchronizationManagerResource() Implements ISynchronizationManagerResource.SetupSynchronizationManagerResource
    Me.m_IsStub = True
  End Sub

#End Region

  ''' <summary>
  ''' Also NonSerialized and not in Properties, so the value type resets to the enum default after
  ''' deserialization and has to be reassigned.
  ''' </summary>
  <NonSerialized()>
  Private m_NetworkValueType As SmartButtonNetworkValueType

  Public Property NetworkValueType As SmartButtonNetworkValueType
    Get
      Return m_NetworkValueType
    End Get
    Set(value As SmartButtonNetworkValueType)
      m_NetworkValueType = value
    End Set
  End Property

  ''' <summary>
  ''' Keeps option bit 4 in step with metric units, then lets dependent users refresh through
  ''' UpdateResourceDrivenUsers.
  ''' </summary>
  Public Overrides Sub ChangeMeasurementSystem(newSystem As Network.Data.MeasurementSystem)
    MyBase.ChangeMeasurementSystem(newSystem)

    Options.Value(4).Value = (newSystem = Network.Data.MeasurementSystem.Metric)
    UpdateResourceDrivenUsers()
  End Sub
End Class
End Namespace
