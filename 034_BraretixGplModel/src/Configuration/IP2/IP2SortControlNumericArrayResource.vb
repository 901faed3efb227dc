' Models a sort control bound to one control array resource, stored as that array's index in the
' Array property, where -1 means no array is selected. The selection is kept valid by resource
' manager events: removing the chosen array resets the value to -1, and a change to its index
' makes the value follow it. Whenever the selection changes, the subscription to the array's
' ResourceDrivenUsersUpdateFinished event and the association relation both move from the old
' array to the new one, so updates on the array refresh this resource's driven users. The runtime
' ID combines the array index, shifted left by 8, with this resource's own index.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Gpl.Model.Platforms.IP2.DeviceTemplates
Imports Braretix.Gpl.Model.Shapes.Blocks.IP2
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization
Imports Braretix.Shared.Properties
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Gpl.Model.Configuration.IP2.Resource.Extensions
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.IP2.ChangeDetection

Namespace Configuration.IP2

  ''' <summary>
  ''' Unlike the array resource, the mode flags also include ShowIncomingRelations.
  ''' </summary>
  <Serializable, PlatformResource(GetType(IP2Platform))>
  <IP2DevicePackageRequirement("com.braretix.dcaf", "2.7")>
  <Description("Sort Control Array")>
  <IncludeInStatistics(True)>
  <DefaultResourceMode(ResourceMode.ReadOnly Or ResourceMode.AllowsMultipleInstances Or ResourceMode.Advanced Or ResourceMode.DisplayUsage Or ResourceMode.ShowIncomingRelations Or ResourceMode.IsNotApplicationResource)>
  <ResourceConfigurationInfo("SortControlNumericArray")>
  <ResourceBlockInfo(GetType(IP2SortControlNumericArray))>
  <ObjectJsonWriter(GetType(IP2SortControlNumericArrayResourceGfxJsonWriter))>
  Public Class IP2SortControlNumericArrayResource
    Inherits AdvancedConfigurableResource
    Implements IIP2Resource, IIP2RuntimeObjectsProvider

#Region " Private members "

    ''' <summary>
    ''' The flag is set while a property change is being dispatched, so changes raised during that
    ''' handling are not handled a second time.
    ''' </summary>
    <NonSerialized>
    Private m_ManualChange As Boolean

    <NonSerialized>
    Private m_ConfigurationDataHandler As IP2ResourceConfigurationDataHandler

#End Region

#Region " driven properties "


    ''' <summary>
    ''' The value is the Index of the selected array resource, with -1 meaning none. The choices
    ''' come from OnQueryArray, named through NameOf so a renamed method fails to compile instead of
    ''' failing silently.
    ''' </summary>
    <DisplayName("Array")>
    <DefaultValue(-1)>
    <AutoSaveProperty(True)>
    <ResourceDrivenUserTrigger(True, True)>
    <CustomEnumProvider(NameOf(OnQueryArray), False, True, True)>
    Public ReadOnly Property Array As GenericProperty(Of Integer)
      Get
        Return DirectCast(Properties("Array"), GenericProperty(Of Integer))
      End Get
    End Property

    Private ReadOnly Property FormatParameters As Dictionary(Of String, ComponentFormatParameter) Implements IComponentFormatParameterProvider.FormatParameters
      Get
        Return GetComponentFormatParameters()
      End Get
    End Property

    Private ReadOnly Property Id As String Implements IGfxConfigurableObject.Id
      Get
        Return GetResourceConfigurationId()
      End Get
    End Property

    ReadOnly Property ConfigurationDataHandler As IP2ResourceConfigurationDataHandler Implements IIP2Resource.ConfigurationDataHandler
      Get
        Return m_ConfigurationDataHandler
      End Get
    End Property
#End Region

#Region " Constructors "

    Public Sub New(index As Integer)
      MyBase.New(index)

      ' As in the array resource, each constructor creates its own handler, paired with this
      ' type's analyzer.
      Me.m_ConfigurationDataHandler = New IP2ResourceGenericConfigurationDataHandler(Of IP2SortControlNumericArrayGfxConfigurationAnalyzer)(Me)
    End Sub

    Protected Sub New(info As SerializationInfo, context As StreamingContext)
      MyBase.New(info, context)

      Me.m_ConfigurationDataHandler = New IP2ResourceGenericConfigurationDataHandler(Of IP2SortControlNumericArrayGfxConfigurationAnalyzer)(Me)
    End Sub

#End Region

#Region " Methods "

    Protected Overrides Sub InitializeProperties()
      MyBase.InitializeProperties()

      Me.Properties.Add(New GenericProperty(Of Integer)(Me, "Array"))
    End Sub

    ''' <summary>
    ''' Removing the handler before adding it means repeated setup with the same selection leaves
    ''' exactly one subscription, and RemoveHandler does nothing when no handler is attached.
    ''' </summary>
    Protected Overrides Sub InternalSetupResource()
      MyBase.InternalSetupResource()

      UnregisterArrayResourceDrivenUsersUpdateEvent(Me.Array.Value)
      RegisterArrayResourceDrivenUsersUpdateEvent(Me.Array.Value)

      UpdateResourceDrivenUsers()
    End Sub

    ''' <summary>
    ''' Manager-level handlers move from the old manager to the new one, so removal and index events
    ''' are only ever received from the current manager.
    ''' </summary>
    Protected Overrides Sub OnResourceManagerChanged(ByVal oldManager As ResourceManager, ByVal newManager As ResourceManager)
      MyBase.OnResourceManagerChanged(oldManager, newManager)

      If oldManager IsNot Nothing Then
        RemoveHandler oldManager.ResourceRemoved, AddressOf OnResourceRemoved
        RemoveHandler oldManager.ResourceIndexChanged, AddressOf OnResourceIndexChanged
        UnregisterArrayResourceDrivenUsersUpdateEvent(Me.Array.Value)
      End If
      If newManager IsNot Nothing Then
        AddHandler newManager.ResourceRemoved, AddressOf OnResourceRemoved
        AddHandler newManager.ResourceIndexChanged, AddressOf OnResourceIndexChanged
        RegisterArrayResourceDrivenUsersUpdateEvent(Me.Array.Value)
      End If
    End Sub

    Private Sub OnResourceRemoved(ByVal sender As Object, ByVal e As ResourceEventArgs)
      ' Only removals from the resource collection outside deserialization are handled. An array
      ' that belongs to a TemporaryProject is ignored, so discarding a temporary copy keeps the
      ' selection.
      If e.Context = ResourceEventContext.ResourceCollection AndAlso Not Me.InDeserializationProcess Then
        Dim arrayResource = TryCast(e.Resource, IP2ControlNumericArrayResource)
        If arrayResource IsNot Nothing AndAlso arrayResource.Index = Me.Array.Value AndAlso Not TypeOf arrayResource.Project Is TemporaryProject Then
          Me.Array.FastSetValue(-1)
        End If
      End If
    End Sub

    Private Sub OnResourceIndexChanged(ByVal sender As Object, ByVal e As ResourceIndexChangeEventArgs)
      Dim arrayResource As IP2ControlNumericArrayResource = TryCast(e.Resource, IP2ControlNumericArrayResource)
      ' Matching is on the old index. For example, with Array = 2 and the array moving from 2 to
      ' 5, Array becomes 5.
      If arrayResource IsNot Nothing AndAlso e.OldIndex = Me.Array.Value Then
        Me.Array.FastSetValue(arrayResource.Index)
      End If
    End Sub

    ''' <summary>
    ''' A change is handled only when no dispatch is already running, the root event actually
    ''' changed a value, and the object is not being deserialized.
    ''' </summary>
    Protected Function ShouldHandleChange(ByVal e As PropertyValueChangedEventArgs) As Boolean
      If Me.m_ManualChange Then Return False
      If Not e.RootEvent.ValueChanged Then Return False
      If Me.InDeserializationProcess Then Return False
      Return True
    End Function

    Protected Overrides Sub OnResourcePropertyChanged(e As ResourcePropertyChangedEventArgs)
      If ShouldHandleChange(e) Then
        ' The flag is cleared in Finally, because an exception left with the flag True would make
        ' ShouldHandleChange reject every later change. The base handler runs either way.
        Me.m_ManualChange = True
        Try
          ' Select Case True runs the first Case whose expression is True. Here it checks by
          ' reference whether the changed property is the Array property.
          Select Case True
            Case e.RootEvent.Property Is Me.Array
              OnArrayChanged(e)
          End Select
        Finally
          Me.m_ManualChange = False
        End Try
      End If
      MyBase.OnResourcePropertyChanged(e)
    End Sub

    Private Sub OnArrayChanged(ByVal e As ResourcePropertyChangedEventArgs)
      ' The old and new values arrive boxed, so CInt unboxes them. For example, going from 2 to 4
      ' moves the event subscription and the relation from array 2 to array 4. When no array has a
      ' given index, as with -1, that step is skipped.
      UnregisterArrayResourceDrivenUsersUpdateEvent(CInt(e.OldValue))
      RegisterArrayResourceDrivenUsersUpdateEvent(CInt(e.NewValue))

      RemoveArrayResourceRelation(CInt(e.OldValue))
      AddArrayResourceRelation(CInt(e.NewValue))
    End Sub

    Public Function GetArrayResource() As IP2ControlNumericArrayResource
      Return GetArrayResource(Me.Array.Value)
    End Function

    Private Function GetArrayResource(ByVal index As Integer) As IP2ControlNumericArrayResource
      ' With no resource manager, the null-conditional yields Nothing. Otherwise this returns the
      ' first array resource whose Index matches, or Nothing if none does.
      Return CType(Me.ResourceManager?.GetResources(GetType(IP2ControlNumericArrayResource), True).FirstOrDefault(Function(r) r.Index = index), IP2ControlNumericArrayResource)
    End Function

    Protected Function OnQueryArray(ByVal prop As ObjectProperty) As List(Of PropertyEnumMember)
      ' The list always starts with a (-1, empty) entry, so the user can clear the selection.
      Dim result As New List(Of PropertyEnumMember)(New PropertyEnumMember() {New PropertyEnumMember(-1, String.Empty)})
      If Me.ResourceManager IsNot Nothing Then
        For Each r As IP2ControlNumericArrayResource In Me.ResourceManager.GetResources(GetType(IP2ControlNumericArrayResource), True)
          result.Add(New PropertyEnumMember(r.Index, r.Name))
        Next
      End If
      Return result
    End Function

    Public Function GetArrayResourceSize() As Integer
      Dim arrayResource As IP2ControlNumericArrayResource = GetArrayResource()
      If arrayResource IsNot Nothing Then
        Return arrayResource.Size.Value
      Else
        ' Nothing in an Integer function returns 0, so callers get 0 when no array is selected.
        Return Nothing
      End If
    End Function

    ''' <summary>
    ''' The relation is added only when a manager exists and an array has that index.
    ''' </summary>
    Private Sub AddArrayResourceRelation(ByVal index As Integer)
      If Me.ResourceManager IsNot Nothing Then
        Dim arrayResource As IP2ControlNumericArrayResource = GetArrayResource(index)
        If arrayResource IsNot Nothing Then
          Me.ResourceManager.AddRelation(Me, arrayResource, ResourceRelationshipType.Association)
        End If
      End If
    End Sub

    ''' <summary>
    ''' The relation is removed under the same conditions as it is added, both a manager and a
    ''' matching array.
    ''' </summary>
    Private Sub RemoveArrayResourceRelation(ByVal index As Integer)
      If Me.ResourceManager IsNot Nothing Then
        Dim arrayResource As IP2ControlNumericArrayResource = GetArrayResource(index)
        If arrayResource IsNot Nothing Then
          Me.ResourceManager.RemoveRelation(Me, arrayResource)
        End If
      End If
    End Sub

    Private Sub RegisterArrayResourceDrivenUsersUpdateEvent(ByVal index As Integer)
      Dim arrayResource As IP2ControlNumericArrayResource = GetArrayResource(index)
      If arrayResource IsNot Nothing Then
        AddHandler arrayResource.ResourceDrivenUsersUpdateFinished, AddressOf OnArrayResourceDrivenUsersUpdateFinished
      End If
    End Sub

    Private Sub UnregisterArrayResourceDrivenUsersUpdateEvent(ByVal index As Integer)
      Dim arrayResource As IP2ControlNumericArrayResource = GetArrayResource(index)
      If arrayResource IsNot Nothing Then
        RemoveHandler arrayResource.ResourceDrivenUsersUpdateFinished, AddressOf OnArrayResourceDrivenUsersUpdateFinished
      End If
    End Sub

    ''' <summary>
    ''' When the selected array finishes updating its driven users, this resource refreshes its own.
    ''' </summary>
    Private Sub OnArrayResourceDrivenUsersUpdateFinished(ByVal sender As Object, ByVal e As EventArgs)
      UpdateResourceDrivenUsers()
    End Sub

    ''' <summary>
    ''' Handlers are detached before the base delete runs, so a deleted resource stops reacting to
    ''' manager and array events.
    ''' </summary>
    Public Overrides Sub Delete()
      If Me.ResourceManager IsNot Nothing Then
        RemoveHandler Me.ResourceManager.ResourceRemoved, AddressOf OnResourceRemoved
        RemoveHandler Me.ResourceManager.ResourceIndexChanged, AddressOf OnResourceIndexChanged
        UnregisterArrayResourceDrivenUsersUpdateEvent(Me.Array.Value)
      End If
      MyBase.Delete()
    End Sub

#End Region

#Region " IIP2Resource interface "
    ''' <summary>
    ''' The list holds either zero or one request, built by the same pattern as in the array
    ''' resource.
    ''' </summary>
    Public Function ProvideWriteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideWriteRequests
      Dim requests As New List(Of IP2ConfigurationRequest)

      Dim writeRequest As IP2ConfigurationRequest = Me.CreateDeviceConfigurationWriteRequest()
      If writeRequest IsNot Nothing Then
        requests.Add(writeRequest)
      End If

      Return requests
    End Function

    ''' <summary>
    ''' The list follows the same zero-or-one rule as the write list.
    ''' </summary>
    Public Function ProvideReadRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideReadRequests
      Dim requests As New List(Of IP2ConfigurationRequest)

      Dim readRequest As IP2ConfigurationRequest = Me.CreateDeviceConfigurationReadRequest()
      If readRequest IsNot Nothing Then
        requests.Add(readRequest)
      End If

      Return requests
    End Function

    ''' <summary>
    ''' The list follows the same zero-or-one rule as the write list.
    ''' </summary>
    Public Function ProvideDeleteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideDeleteRequests
      Dim requests As New List(Of IP2ConfigurationRequest)

      Dim deleteRequest As IP2ConfigurationRequest = Me.CreateDeviceConfigurationDeleteRequest()
      If deleteRequest IsNot Nothing Then
        requests.Add(deleteRequest)
      End If

      Return requests
    End Function
#End Region

#Region " IP2RuntimeObjectsProvider interface "

    Public Function GetRuntimeId() As Integer
      ' Worked example: an array index of 3 and an own index of 5 give (3 << 8) Or 5 = 768 Or 5 =
      ' 773. With no array, GetValueOrDefault supplies 0, so the ID equals the own index. The two
      ' parts stay separate only while the own index is below 256.
      Return ((Me.GetArrayResource()?.Index).GetValueOrDefault() << 8) Or Me.Index
    End Function

    Private Function ProvideRuntimeObjects() As IP2RuntimeObjectCollection Implements IIP2RuntimeObjectsProvider.ProvideRuntimeObjects
      ' The identifier uses the SortNumericArray type together with the combined ID from
      ' GetRuntimeId.
      Dim identifier As New IP2RuntimeObjectSimpleIdentifier(IP2RuntimeObjectType.SortNumericArray, Me.GetRuntimeId())
      ' With no selected array, GetArrayResource() returns Nothing and no runtime object is
      ' provided. The path matches the array's own "Write" runtime object.
      Dim arrayResource As IP2ControlNumericArrayResource = Me.GetArrayResource()
      If arrayResource Is Nothing Then
        Return New IP2RuntimeObjectCollection()
      End If
      Dim rtPath As String = arrayResource.GetRuntimeObjectPathFromRequest("Write")
      Return New IP2RuntimeObjectCollection(New IP2RuntimeObject() {
                                            Me.CreateRuntimeObject(identifier, rtPath)
                                           })
    End Function

#End Region

  End Class

End Namespace
