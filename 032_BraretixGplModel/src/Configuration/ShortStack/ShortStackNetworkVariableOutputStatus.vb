' Maps one indexed status output network variable on a ShortStack device to a configurable
' resource, and keeps its data type, display format, change-of-value send times and network name
' in step with the device's LON service. InitializeProperties registers the properties, then
' InternalSetupResource binds the two send-time properties to configuration properties of the
' variable named by GetCommonVariableName. Setting Type cascades into Format, which pushes the
' format to the device variable and rebuilds the resource format. InternalConfigureDevice
' reapplies the type and writes the name. After SetupSynchronizationManagerResource marks the
' resource as a stub, both of those methods skip all device work. The file also declares a field
' attribute that carries a Type.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.Common.Shared
Imports Braretix.Gpl.Model.Configuration.Drc
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Serialization

Namespace Configuration.ShortStack
  <Serializable()> _
  <Description("Network Variable Output Status")> _
  <IncludeInStatistics(False)> _
  <DefaultResourceMode(ResourceMode.Internal Or ResourceMode.MultipleResources Or ResourceMode.MultipleIndexes Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed)> _
  <ResourceConfigurationInfo("NetworkVariableOutputStatus")> _
  Public Class ShortStackNetworkVariableStatusResource
    Inherits ShortStackCommonResource
    Implements INetworkVariableStatusResource
    Implements INetworkVariableChangeableType
    Implements INetworkVariableChangeableName
    Implements ISynchronizationManagerResource

#Region "Constructors"
    Public Sub New(ByVal index As Integer)
      MyBase.New(index)
    End Sub

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      MyBase.New(info, context)
    End Sub
#End Region

#Region "Initialization"
    Protected Overrides Sub InitializeProperties()
      MyBase.InitializeProperties()

      ' The keys "CovPeriod", "CovMinSendTime" and "NetworkName" must match the lookups in the
      ' typed accessors further down, or those DirectCasts fail.
      Properties.Add(New DrfConfigurationProperty(Me, "CovPeriod"))
      Properties.Add(New DrfConfigurationProperty(Me, "CovMinSendTime"))
      Properties.Add(New StringProperty(Me, "NetworkName"))

      ' The defaults are assigned before the Save call below, so that call already sees 600 and
      ' 10.
      CovPeriod.Value = 600
      CovMinSendTime.Value = 10

      ' The name is kept out of the binary stream; it reaches the device through the rename in
      ' WriteNetworkVariableName instead.
      NetworkName.IncludeInBinaryStream = False

      Save()
    End Sub

    Protected Overrides Sub InternalSetupResource()
      MyBase.InternalSetupResource()
      If (Not m_isStub) Then
        ' With Index 0 the variable is nvoStatus01, so CovPeriod binds to SCPTmaxSendTime under
        ' Program/NetworkVariables/nvoStatus01, and CovMinSendTime binds to SCPTminSendTime on the
        ' same variable.
        ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(CovPeriod, String.Format("LonMarkObjects:ProgrammaticName=Program/NetworkVariables:ProgrammaticName={0}/ConfigurationProperties:ProgrammaticName=SCPTmaxSendTime", GetCommonVariableName())))
        ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(CovMinSendTime, String.Format("LonMarkObjects:ProgrammaticName=Program/NetworkVariables:ProgrammaticName={0}/ConfigurationProperties:ProgrammaticName=SCPTminSendTime", GetCommonVariableName())))

        ' The SCPT formats are built against the device program ID, so the two send-time types
        ' resolve within that program.
        Dim lonService As ILonService = DevicePlatform.Device.GetService(Of ILonService)()
        CovMinSendTime.Format = New TypeFormatInfo("SCPTminSendTime", lonService.ProgramId)
        CovPeriod.Format = New TypeFormatInfo("SCPTmaxSendTime", lonService.ProgramId)
      End If
    End Sub

    Protected Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
      MyBase.GetObjectData(info, context)

      ' The type and format fields are not serialized, so, when a type is set, they are saved by
      ' their full names and rebuilt from them on load.
      If m_type IsNot Nothing Then
        info.AddValue("Type", m_type.FullTypeName)
        info.AddValue("Format", m_format.FullFormatName)
      End If
    End Sub

    Protected Overrides Sub SetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo)
      MyBase.SetObjectData(info)

      Dim typeName As String = String.Empty
      ' Format is read only when Type is present, mirroring GetObjectData, which writes both or
      ' neither.
      If SerializationTools.TryGetElementInSerializationInfo(info, "Type", typeName) Then
        m_type = New TypeFormatInfo(typeName)
        m_format = New TypeFormatInfo(info.GetString("Format"))
      End If
    End Sub

    Public Overrides Sub CopyTo(ByVal resource As ConfigurableResource)
      Dim target = TryCast(resource, ShortStackNetworkVariableStatusResource)
      ' Assigning target.Type also runs the Type setter on the target, which derives its Format. A
      ' target with a negative Index is skipped. The base copy runs afterwards in either case.
      If target IsNot Nothing AndAlso Type IsNot Nothing AndAlso target.Index >= 0 Then
        target.Type = Type
      End If
      MyBase.CopyTo(resource)
    End Sub

    Protected Overrides Sub InternalConfigureDevice(ByVal platform As Platform)
      If Not m_isStub Then
        ' The resource maps to one variable, the single element that GetNetworkVariables returns.
        Dim v As INetworkVariable = GetNetworkVariables()(0)
        ' The type is refreshed first so the comparison below uses the device's current type, not
        ' a cached one.
        v.RefreshType()

        ' restore type, in case of a synchronize operation
        If Me.Type <> v.Type Then
          SetType()
        End If

        ' True writes the name straight away instead of queueing a rename task.
        WriteNetworkVariableNames(True)
      End If

      MyBase.InternalConfigureDevice(platform)
    End Sub
#End Region

#Region "Members"
    <NonSerialized()> _
    Private m_type As TypeFormatInfo
    Public Property Type As TypeFormatInfo Implements INetworkVariableChangeableType.Type
      Set(ByVal value As TypeFormatInfo)
        ' Only the type part of the passed info is kept, and the comparison and stored value use
        ' that.
        value = value.Type
        If (m_type <> value) Then
          Dim e As New PropertyChangedEventArgs(Me, "Type", m_type, value)
          m_type = value.Clone()
          OnPropertyChanged(e)
          Project.NotifyProjectChanged()
        End If
        ' When there is no format yet, or its type no longer matches, a format is derived from the
        ' new type; assigning it runs the Format setter with all its device updates.
        If Format Is Nothing OrElse m_type <> Format.Type Then
          Dim newFormat As TypeFormatInfo = m_type.Clone()
          Me.Format = newFormat
        End If
      End Set
      Get
        Return m_type
      End Get
    End Property

    <NonSerialized()> _
    Private m_format As TypeFormatInfo
    Public Overridable Property Format As TypeFormatInfo Implements INetworkVariableChangeableType.Format
      Set(ByVal value As TypeFormatInfo)
        ' Object.Equals tolerates Nothing on either side; an equal format raises no event and
        ' touches neither the device nor the resource format.
        If (Not Object.Equals(value, m_format)) Then
          Dim e As New PropertyChangedEventArgs(Me, "Format", m_format, value)
          m_format = value.Clone()
          ' The new format is pushed to the device variable, if any, and the resource format is
          ' rebuilt with AutoSelect off so the chosen format is kept.
          Dim nvs As INetworkVariable() = GetNetworkVariables()
          ' GetNetworkVariables returns Nothing when no device platform is set, so the device push
          ' is skipped then.
          If nvs IsNot Nothing Then
            DirectCast(nvs(0), ILonDataObject).ChangeFormat(m_format.Clone(), True)
          End If

          Me.ResourceFormat = New DrfFormat(value.Clone())
          CType(Me.ResourceFormat, DrfFormat).AutoSelect = False
          OnPropertyChanged(e)
          UpdateResourceDrivenUsers()
        End If
      End Set
      Get
        Return m_format
      End Get
    End Property

    Public ReadOnly Property NumberOfValuesPerNV As Integer Implements INetworkVariableStatusResource.NumberOfValuesPerNV
      Get
        ' Half the root node count is returned. Because "/" yields a Double that is converted to
        ' Integer, 6 nodes give 3, 5 nodes give 2.5, which rounds to even 2, and 7 nodes give 3.5,
        ' which rounds to 4.
        Return Type.TypeRootNode.Nodes.Count / 2
      End Get
    End Property

    Public ReadOnly Property CovPeriod As DrfConfigurationProperty Implements INetworkVariableStatusResource.CovPeriod
      Get
        Return DirectCast(Me.Properties.Item("CovPeriod"), DrfConfigurationProperty)
      End Get
    End Property
    Public ReadOnly Property CovMinSendTime As DrfConfigurationProperty Implements INetworkVariableStatusResource.CovMinSendTime
      Get
        Return DirectCast(Me.Properties.Item("CovMinSendTime"), DrfConfigurationProperty)
      End Get
    End Property

    Public ReadOnly Property NetworkName As StringProperty
      Get
        Return DirectCast(Properties.Item("NetworkName"), StringProperty)
      End Get
    End Property

    ''' <summary>
    ''' Because the field is not serialized, it is False again after loading; only
    ''' SetupSynchronizationManagerResource sets it.
    ''' </summary>
    <NonSerialized()> _
    Private m_isStub As Boolean
#End Region

#Region "INetworkVariableStatusResource Members"
    Public Function GetNetworkVariables() As INetworkVariable() Implements INetworkVariableChangeableType.GetNetworkVariables
      If DevicePlatform Is Nothing Then
        Return Nothing
      End If

      ' Looks up the "Program" LonMark object and then queries its variable by programmatic name.
      ' The current format is applied so that callers see values in it.
      Dim v As INetworkVariable = DirectCast(DevicePlatform.Device.GetService(Of ILonService).LonMarkObjects.Item("Program"), ILonObject).GetObjectFromQuery("NetworkVariables:ProgrammaticName=" + GetCommonVariableName(), False)
      If (Format IsNot Nothing) Then
        DirectCast(v, ILonDataObject).ChangeFormat(Format.Clone())
      End If

      Return New INetworkVariable() {v}
    End Function
#End Region

#Region "INetworkVariableChangeableName Members"
    Private Function GetNetworkVariablesWithNames() As System.Collections.Generic.Dictionary(Of INetworkVariable, String) Implements INetworkVariableChangeableName.GetNetworkVariablesWithNames
      Dim variables As New System.Collections.Generic.Dictionary(Of INetworkVariable, String)
      ' The dictionary always has one entry: the single variable paired with the configured name.
      variables.Add(GetNetworkVariables()(0), NetworkName.Value)
      Return variables
    End Function
#End Region

#Region "INetworkVariableChangeableType Members"
    Public Overridable Sub SetType() Implements INetworkVariableChangeableType.SetType
      ' Without a device platform or device there is nothing to change, so the call is silently a
      ' no-op.
      If Me.DevicePlatform Is Nothing OrElse Me.DevicePlatform.Device Is Nothing Then
        Return
      End If

      Dim v As INetworkVariable = GetNetworkVariables()(0)
      ' Returns without changing anything when the device is offline and its service cannot change
      ' a variable's type offline.
      If Not Me.DevicePlatform.Device.GetService(Of ILonService).IsFeatureSupported(ServerFeature.NetworkVariableChangeTypeOffline) AndAlso (Not Me.DevicePlatform.DeviceIsOnline) Then
        Return
      End If
      v.ChangeType(Me.Type.Clone(), False)

      ' Display the format chosen by the user
      DirectCast(v, ILonDataObject).ChangeFormat(Me.Format.Clone(), True)
    End Sub

    Private Function GetIncludedTypes() As System.Collections.Generic.List(Of IObjectMemberEvaluator) Implements INetworkVariableChangeableType.GetIncludedTypes
      ' Both lists are empty, so no type is singled out for inclusion or exclusion.
      Return New List(Of IObjectMemberEvaluator)
    End Function

    Private Function GetExcludedTypes() As System.Collections.Generic.List(Of IObjectMemberEvaluator) Implements INetworkVariableChangeableType.GetExcludedTypes
      Return New List(Of IObjectMemberEvaluator)
    End Function
#End Region

#Region "ISharedNetworkVariable Members"
    Public Function GetCommonVariableName() As String Implements INetworkVariableStatusResource.GetCommonVariableName
      ' Index 0 gives nvoStatus01 and Index 9 gives nvoStatus10. The "00" pattern only pads to two
      ' digits, so Index 99 gives nvoStatus100.
      Return String.Format("nvoStatus{0:00}", Me.Index + 1)
    End Function
    Public Function GetCommonVariableFormat() As String Implements INetworkVariableStatusResource.GetCommonVariableFormat
      Return Type.TypeName
    End Function
#End Region

#Region "IEditableResource Members"
    Protected Overrides Sub OnResourcePropertyChanged(ByVal e As ResourcePropertyChangedEventArgs)
      MyBase.OnResourcePropertyChanged(e)

      ' Only NetworkName changes on a resource that is no longer new trigger a write, and that
      ' write is queued as a task.
      If Not IsNew AndAlso e.Property Is NetworkName Then
        WriteNetworkVariableNames(False)
      End If
    End Sub

    ''' <summary>
    ''' Manual naming is not offered here: the getter always returns False and the setter discards
    ''' its value.
    ''' </summary>
    Public Property ManualNetworkName() As Boolean Implements INetworkVariableChangeableName.ManualNetworkName
      Set(ByVal value As Boolean)
      End Set
      Get
        Return False
      End Get
    End Property

    Public Sub WriteNetworkVariableNames(ByVal sync As Boolean) Implements INetworkVariableChangeableName.WriteNetworkVariableNames
      If Me.Project Is Nothing OrElse Me.Project.ChangingDevicePlatform Then
        Return
      End If
      ' A Static local in an instance method is kept per instance; it blocks re-entry while a
      ' write is in progress, and the Finally block clears it even when the write throws.
      Static isSaving As Boolean = False
      ' A negative Index means the resource is not placed, so nothing is written.
      If isSaving OrElse Index < 0 Then
        Return
      End If
      Try
        isSaving = True
        If Not sync Then
          ' The asynchronous path hands the work to the project's task manager together with the
          ' current device platform.
          Dim task As New RenameNetworkVariableTask(Me, Me.DevicePlatform)
          Me.Project.TaskManager.AddTask(task)
        Else
          WriteNetworkVariableName()
        End If
      Finally
        isSaving = False
      End Try
    End Sub

    Private Sub WriteNetworkVariableName()
      ' An empty or Nothing name is saved before the rename is attempted.
      If String.IsNullOrEmpty(NetworkName.Value) Then
        NetworkName.Save()
      End If

      Dim nv As INetworkVariable = Me.GetNetworkVariables()(0)
      If nv IsNot Nothing Then
        Try
          ' The device variable is renamed first, then the local Name is set to match. Any
          ' exception is logged and not rethrown, so device configuration carries on.
          nv.Rename(NetworkName.Value, True)
          nv.Name = NetworkName.Value
        Catch ex As Exception
          Braretix.Shared.Runtime.ErrorManager.LogError(ex)
        End Try
      End If
    End Sub
#End Region

#Region "ISynchronizationManagerResource"
    Public Sub SetupSynchronizationManagerResource() Implements ISynchronizationManagerResource.SetupSynchronizationManagerResource
      ' A stub resource keeps its properties but skips the configuration bindings and the device
      ' writes in InternalSetupResource and InternalConfigureDevice.
      m_isStub = True
    End Sub
#End Region

  End Class

  ''' <summary>
  ''' A field-only attribute that holds the Type given at construction and exposes it read-only.
  ''' </summary>
  <AttributeUsage(AttributeTargets.Field)> _
  Public NotInheritable Class MapToShortStackObjectAttribute
    Inherits Attribute

    Private m_objectType As Type

    Public ReadOnly Property ObjectType As Type
      Get
        Return m_objectType
      End Get
    End Property

    Public Sub New(ByVal objectType As Type)
      m_objectType = objectType
    End Sub
  End Class
End Namespace
