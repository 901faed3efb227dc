' Models an internal variable: it exposes name, description, value and a Persist flag through the
' property bag, and keeps a companion PersistentValueResource linked to it whenever Persist is
' true. A change to Persist reaches OnResourcePropertyChanged, which hands it to OnPersistChanged;
' that calls AssignPersistentResource, which deletes any existing persistent resource and creates
' a new one under a SingleOwnership relation if Persist is set. The m_PersistChanged flag makes
' HasChanged report such a change until InternalSave or InternalCancel clears it. Present values
' come from the device platform when it implements IInternalVariablesHolder and are formatted
' through ResourceFormat when one is set.
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Shared.Properties

Namespace Configuration
  <Serializable>
  <Common.PresentValueCompatible(True)>
  <ComponentModel.Description("Internal Variable")>
  <IncludeInStatistics(True)>
  <DefaultResourceMode(ResourceMode.MultipleIndexes Or ResourceMode.MultipleResources Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed Or ResourceMode.Dynamic)>
  <PlatformResource(GetType(Platforms.Platform))>
  <ResourceBlockInfo(GetType(Shapes.Blocks.InternalVariable))>
  Public Class InternalVariableResource
    Inherits AdvancedConfigurableResource
    Implements IPresentValueHolder
    Implements IPointInfoProvider

#Region "Public properties"
    ''' <summary>
    ''' Index of the linked persistent resource, or -1 when none is linked; InternalSetupResource
    ''' treats -1 as the sign that one must be created.
    ''' </summary>
    Public ReadOnly Property PersistentValueIndex() As Integer
      Get
        Dim resource = GetPersistentResource()
        If resource IsNot Nothing Then
          Return resource.Index
        Else
          Return -1
        End If
      End Get
    End Property

    <Reportable(True, 100)> <ComponentModel.Category("General")>
    Public ReadOnly Property Persist() As GenericProperty(Of Boolean)
      Get
        ' Backed by the bag entry added in InitializeProperties; a change to it goes through
        ' OnResourcePropertyChanged, which relinks the persistent resource.
        Return DirectCast(Properties("Persist"), GenericProperty(Of Boolean))
      End Get
    End Property

    Friend Overrides ReadOnly Property CanBeSerialized() As Boolean
      Get
        'Serialize object even if there is no setting whenever it has a non-default Persist value
        Return True
      End Get
    End Property

    <ComponentModel.Browsable(False), SerializableProperty(False)> <DisplayValueProvider("GetFormattedValue")>
    Public ReadOnly Property Value() As GenericProperty(Of Single)
      Get
        ' Not serialized; its display text comes from GetFormattedValue, which first refreshes the
        ' value from the platform when possible.
        Return DirectCast(Properties("Value"), GenericProperty(Of Single))
      End Get
    End Property

    <ComponentModel.DisplayName("Description"), ComponentModel.Category("General"), XmlVisible(False), SerializableProperty(False)>
    Public ReadOnly Property ObjectDescription() As ReflectionMemberProperty(Of String)
      Get
        ' Reflects the resource's Description member; hidden from XML and not serialized, as the
        ' underlying member carries the data.
        Return DirectCast(Properties("ObjectDescription"), ReflectionMemberProperty(Of String))
      End Get
    End Property

    <ComponentModel.DisplayName("Object name"), ComponentModel.Category("General"), XmlVisible(False), SerializableProperty(False)>
    Public Overridable ReadOnly Property ObjectName() As ReflectionMemberProperty(Of String)
      Get
        Return DirectCast(Properties("ObjectName"), ReflectionMemberProperty(Of String))
      End Get
    End Property
#End Region

#Region "Protected properties"
    ''' <summary>
    ''' Re-entrancy guard: true while a property change is being handled, so changes made during
    ''' that handling (Persist.Save, ResetPersistValue) are not handled a second time.
    ''' </summary>
    Protected Property ManualChange() As Boolean
      Get
        Return m_ManualChange
      End Get
      Set(ByVal value As Boolean)
        m_ManualChange = value
      End Set
    End Property
#End Region

#Region "Private fields"
    <NonSerialized>
    Private m_ManualChange As Boolean

    ''' <summary>
    ''' Set only when Persist actually changes value; it keeps HasChanged true until a save or
    ''' cancel clears it.
    ''' </summary>
    <NonSerialized>
    Private m_PersistChanged As Boolean = False
#End Region

#Region "Constructor and Serialization"
    Public Sub New(ByVal index As Integer)
      MyBase.New(index)
    End Sub

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      MyBase.New(info, context)
    End Sub

#End Region

#Region "Protected methods"

    Protected Overrides Sub InitializeProperties()
      MyBase.InitializeProperties()

      ' Bag keys must match the strings the property getters look up, or their DirectCast lookups
      ' fail.
      Properties.Add(New ReflectionMemberProperty(Of String)(Me, "ObjectName", "Name"))
      Properties.Add(New ReflectionMemberProperty(Of String)(Me, "ObjectDescription", "Description"))
      Properties.Add(New GenericProperty(Of Single)(Me, "Value"))
      Properties.Add(New GenericProperty(Of Boolean)(Me, "Persist"))
      ' Resetting ObjectName gives an empty string.
      ObjectName.PropertyResetValue = String.Empty
    End Sub

    ''' <summary>Define serialization method for the property bag</summary>
    Protected Overrides Sub SetObjectData(ByVal info As SerializationInfo)
      ' The base class restores its own data first; "PST" is optional, so data without it keeps
      ' the default Persist value.
      MyBase.SetObjectData(info)

      If [Shared].Serialization.SerializationTools.SerializationInfoContainsElementName(info, "PST") Then
        Persist.Value = info.GetBoolean("PST")
        Persist.Save()
      End If
    End Sub

    Protected Overrides Sub InternalSave()
      MyBase.InternalSave()
      ' The Persist change is committed with the rest, so it no longer counts as pending.
      m_PersistChanged = False
    End Sub

    Protected Overrides Sub InternalCancel()
      MyBase.InternalCancel()
      ' A cancel also drops the pending Persist change.
      m_PersistChanged = False
    End Sub

    Public Overrides Function HasChanged() As Boolean
      ' Persist changes are tracked apart from the base state, so both are combined here.
      Return MyBase.HasChanged OrElse m_PersistChanged
    End Function

    Protected Overrides Sub OnResourcePropertyChanged(ByVal e As ResourcePropertyChangedEventArgs)
      MyBase.OnResourcePropertyChanged(e)
      'Manage link between Persist and PersistentValue
      If Not ManualChange Then
        ManualChange = True
        Try
          ' Only a change that started at Persist itself triggers relinking; changes caused by
          ' other properties are ignored here.
          If e.RootEvent.Property Is Me.Persist Then
            OnPersistChanged(e)
          End If
        Finally
          ' Reset in Finally so a failure rethrown from AssignPersistentResource does not leave
          ' later changes ignored.
          ManualChange = False
        End Try
      End If
    End Sub

    Protected Overridable Sub OnPersistChanged(ByVal e As ResourcePropertyChangedEventArgs)
      ' Skipped while deserializing; InternalSetupResource later creates a missing persistent
      ' resource when Persist is true.
      If Not Deserializing Then
        AssignPersistentResource()
        ' A property event that did not alter the value still relinks but does not mark the
        ' resource as changed.
        If e.ValueChanged Then
          m_PersistChanged = True
        End If
      End If
    End Sub

    Protected Overridable Sub ResetPersistValue()
      'Reset Persist value if allowed
      If Project Is Nothing OrElse Not TypeOf Project Is TemporaryProject Then
        Persist.Value = False
      End If
    End Sub


    'Called whenever Persist changes
    Protected Sub AssignPersistentResource()
      ' Without a ResourceManager nothing is linked or deleted, and Persist is left unsaved.
      If ResourceManager IsNot Nothing Then
        Dim currentPersistResource = GetPersistentResource()
        'First, delete any previous resource
        If currentPersistResource IsNot Nothing Then
          ' Deleting first means a new resource is never created alongside the one
          ' GetPersistentResource returns.
          currentPersistResource.Delete()
        End If
        Try
          'Then recreate a new resource if required
          If Persist.Value Then
            ' The new resource is tied to this one by the relation that CreatePersistentResource
            ' adds, so GetPersistentResource finds it later.
            Dim persistV = CreatePersistentResource()
          End If
        Catch ex As Exception
          ' On a failed creation Persist is turned off (except in temporary projects) before the
          ' exception is passed on.
          ResetPersistValue()
          Throw
        Finally
          'Manage the case where CreatePersistentResource() failed
          Persist.Save()
        End Try
      End If
    End Sub

    Protected Overridable Function CreatePersistentResource() As PersistentValueResource
      ' Takes the next available PersistentValueResource from the manager and makes this resource
      ' its single owner.
      Dim usageInfo As ResourceUsageInfo = ResourceManager.CreateNextResource(GetType(PersistentValueResource), Nothing)
      ResourceManager.AddRelation(Me, usageInfo, ResourceRelationshipType.SingleOwnership)
      Return CType(usageInfo, PersistentValueResource)
    End Function

    Private Function GetPersistentResource() As PersistentValueResource
      ' Only the first relation to a PersistentValueResource is used; none gives Nothing.
      Dim relations As List(Of ResourceRelationship) = Me.GetRelationsAsSource(GetType(PersistentValueResource))
      If relations.Count > 0 Then
        Return CType(relations(0).ToResource, PersistentValueResource)
      Else
        Return Nothing
      End If
    End Function

    ''' <summary>
    ''' Once no user is left, Persist is reset, which in turn removes the persistent resource.
    ''' </summary>
    Protected Overrides Sub ManageLastUserRemoved(ByVal user As ResourceUserInfo)
      MyBase.ManageLastUserRemoved(user)
      'Manage persistent resource cleanup
      ResetPersistValue()
      'Note: we now delete the persist resource through ResetPersistValue() (which leads to a property change)
    End Sub


    ''' <summary>
    ''' Returns 0 when the platform does not hold internal variables; otherwise the platform value
    ''' at this resource's Index.
    ''' </summary>
    Protected Overridable Function IPresentValueHolder_GetValue() As Object
      Dim value As Single = 0
      If TypeOf DevicePlatform Is Platforms.IInternalVariablesHolder Then
        value = DirectCast(DevicePlatform, Platforms.IInternalVariablesHolder).GetPresentValue(Index)
      End If
      Return value
    End Function

    ''' <summary>
    ''' The private interface member forwards to an overridable method, so subclasses can change the
    ''' behaviour without reimplementing the interface.
    ''' </summary>
    Private Function IPresentValueHolder_GetValue1() As Object Implements Common.IPresentValueHolder.GetValue
      Return IPresentValueHolder_GetValue()
    End Function

    Protected Overridable Function IPresentValueHolder_GetFormattedValue() As String
      ' With no ResourceFormat the number is turned into text with CStr.
      Dim value As Single = CType(IPresentValueHolder_GetValue(), Single)
      If ResourceFormat IsNot Nothing Then
        Return ResourceFormat.GetFormattedText(value, Me.Project)
      Else
        Return CStr(value)
      End If
    End Function


    Private Function IPresentValueHolder_GetFormattedValue1() As String Implements Common.IPresentValueHolder.GetFormattedValue
      Return IPresentValueHolder_GetFormattedValue()
    End Function


    ''' <summary>
    ''' Returns the format object itself, not a name.
    ''' </summary>
    Protected Overridable Function IPresentValueHolder_GetFormatName() As PortFormat
      Return Me.ResourceFormat
    End Function

    Private Function IPresentValueHolder_GetFormatName1() As PortFormat Implements Common.IPresentValueHolder.GetFormat
      Return IPresentValueHolder_GetFormatName()
    End Function

#End Region

#Region "Public methods"
    Public Function GetPointInformation() As PointInfo Implements IPointInfoProvider.GetPointInformation
      ' Spaces are removed from the display name, so a name "Internal Variable" becomes
      ' "InternalVariable".
      Return (New PointInfo(ResourceManager.GetResourceDisplayName(Me.GetType()).Replace(" "c, ""), Me.Name, 1000, Me.Index, GetIndexToDisplay()))
    End Function
#End Region

#Region "Private methods"
    ''' <summary>
    ''' Unlike IPresentValueHolder_GetFormattedValue, this also writes the platform value into Value
    ''' and saves it before formatting; with no platform holder it formats the stored Value.
    ''' </summary>
    Private Function GetFormattedValue() As String
      'If the value is managed by the platform (standard input...), update it before retrieving it
      If TypeOf DevicePlatform Is Platforms.IInternalVariablesHolder Then
        Value.Value = DirectCast(DevicePlatform, Platforms.IInternalVariablesHolder).GetPresentValue(Me.Index)
        Value.Save()
      End If
      If ResourceFormat IsNot Nothing Then
        Return ResourceFormat.GetFormattedText(Value.Value, Me.Project)
      Else
        Return Value.Value.ToString()
      End If
    End Function

#End Region

#Region "Overrides of base class properties"
    Protected Overrides Sub InternalSetupResource()
      MyBase.InternalSetupResource()

      ' Make sure we have a persistent resource if persisted variable
      If Persist.Value AndAlso PersistentValueIndex = -1 Then
        AssignPersistentResource()
      End If
    End Sub


#End Region
  End Class
End Namespace
