' Defines a component that holds a bounded list of holders, plus the XML writers for both types;
' each holder picks one custom action by numeric id from a shared custom action manager. The
' manager reaches the component through its owning entity's common resource. The component copies
' its Enabled flag into every holder's management flag, and each holder then acquires or releases
' its chosen id on the manager whenever the id, the flag or the manager changes. The component
' also gives each holder a filter delegate that hides ids already chosen by the other holders.
' While a configuration CRC is being computed, the writers drop the raw ids and write each
' referenced action's own CRC instead.
Imports System.ComponentModel
Imports System.Xml
Imports Braretix.Shared.Collections
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml
Imports Braretix.Gpl

Namespace Configuration.IP.SmartSense

  ''' <summary>
  ''' Owns the holder list and pushes its Enabled state and its filter into every holder in that
  ''' list, including holders added later.
  ''' </summary>
  <Serializable, ObjectXmlWriter(GetType(SmartSenseCustomActionComponentXmlWriter))>
  Public Class SmartSenseCustomActionComponent
    Inherits SmartSenseEntityOwnableComponent
    Implements ISmartSenseEntity

    Public Const DefaultComponentName As String = "Custom Action Component"
    ''' <summary>
    ''' These bounds feed the ManageableCollection range check on CustomActions (0 to 8 holders) and
    ''' the padding loop in InternalSetupCustomActionComponent.
    ''' </summary>
    Private Const MinCustomActions As Integer = 0
    Private Const MaxCustomActions As Integer = 8

#Region "Fields"
    ''' <summary>
    ''' These fields are NonSerialized, so after deserialization the manager is Nothing and
    ''' m_Initialized is False until the owner is set and setup runs again.
    ''' </summary>
    <NonSerialized> Private m_CustomActionManager As SmartSenseCustomActionManager
    ''' <summary>
    ''' Re-entrancy guard: while True, ShouldHandleChange rejects every change, so changes this
    ''' class makes itself do not trigger its own handlers again.
    ''' </summary>
    <NonSerialized> Private m_ManualChange As Boolean
    <NonSerialized> Private m_Initialized As Boolean
#End Region

#Region "Interfaces"
    Private ReadOnly Property ISmartSenseEntity_Name As String Implements ISmartSenseEntity.Name
      Get
        ' Entities are identified by the current text of their Name property.
        Return Me.Name.Value
      End Get
    End Property
#End Region

#Region "Properties"
    Public ReadOnly Property CustomActionManager As SmartSenseCustomActionManager
      Get
        Return m_CustomActionManager
      End Get
    End Property

    <Browsable(False)>
    <Category("General")>
    <DisplayName("Name")>
    <DefaultValue(SmartSenseCustomActionComponent.DefaultComponentName)>
    Public Overrides ReadOnly Property Name As GenericProperty(Of String)
      Get
        Return MyBase.Name
      End Get
    End Property

    <Browsable(False)>
    <Category("General")>
    <DisplayName("Enabled")>
    <DefaultValue(False)>
    <Cancellable(False)>
    Public ReadOnly Property Enabled As GenericProperty(Of Boolean)
      Get
        Return DirectCast(Me.Properties("Enabled"), GenericProperty(Of Boolean))
      End Get
    End Property

    <Category("General")>
    <DisplayName("Custom actions")>
    <ManageableCollection(True, AddContentMethodName:="AddCustomActionToCollection", MinCount:=MinCustomActions, MaxCount:=MaxCustomActions)>
    <CollectionValidationMode(CollectionValidationMode.RangeCheck)>
    <BindableProperty(False)>
    Public ReadOnly Property CustomActions As GenericProperty(Of SmartSenseEntityOwnableObjectPropertyContainerCollection(Of SmartSenseEntityCustomActionHolder))
      Get
        Return DirectCast(Me.Properties("CustomActions"), GenericProperty(Of SmartSenseEntityOwnableObjectPropertyContainerCollection(Of SmartSenseEntityCustomActionHolder)))
      End Get
    End Property

    Private Property ManualChange As Boolean
      Get
        Return m_ManualChange
      End Get
      Set(value As Boolean)
        m_ManualChange = value
      End Set
    End Property

    ''' <summary>
    ''' Is True only while the nearest owner providing CRC data is computing it, and False when no
    ''' such owner exists; both XML writers use it to switch between normal output and CRC output.
    ''' </summary>
    Public ReadOnly Property IsComputingConfigurationCrcData As Boolean
      Get
        Dim provider As ISmartSenseConfigurationCrcDataProvider = Me.NearestOwner(Of ISmartSenseConfigurationCrcDataProvider)()
        If provider Is Nothing Then
          Return False
        Else
          Return provider.IsComputingConfigurationCrcData
        End If
      End Get
    End Property
#End Region

#Region "Life cycle"
    Public Sub New()
      MyBase.New()
    End Sub

    Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
    End Sub

    ''' <summary>
    ''' Registers handlers on the fresh empty collection at once, so holders inserted before setup
    ''' still receive the filter delegate.
    ''' </summary>
    Protected Overrides Sub InitializeProperties()
      MyBase.InitializeProperties()
      Me.AddProperty(New GenericProperty(Of Boolean)(Me, "Enabled"))
      Me.AddProperty(New GenericProperty(Of SmartSenseEntityOwnableObjectPropertyContainerCollection(Of SmartSenseEntityCustomActionHolder))(Me, "CustomActions", New SmartSenseEntityOwnableObjectPropertyContainerCollection(Of SmartSenseEntityCustomActionHolder)()))

      RegisterCustomActionCollectionHandlers(Me.CustomActions.Value)

      Me.Save()
    End Sub

    ''' <summary>
    ''' The manager is compared by reference, so passing the current manager again does nothing and
    ''' the change hook fires only on a real change.
    ''' </summary>
    Public Sub SetCustomActionManager(customActionManager As SmartSenseCustomActionManager)
      If Not Object.ReferenceEquals(m_CustomActionManager, customActionManager) Then
        Dim old As SmartSenseCustomActionManager = m_CustomActionManager
        m_CustomActionManager = customActionManager
        OnCustomActionManagerChanged(old, customActionManager)
      End If
    End Sub

    Protected Overridable Sub OnCustomActionManagerChanged(oldCustomActionManager As SmartSenseCustomActionManager, newCustomActionManager As SmartSenseCustomActionManager)
    End Sub

    Public Function GetCommonResource() As SmartSenseCommonResource Implements ISmartSenseEntity.GetCommonResource
      ' Returns Nothing when there is no owning entity, which in turn clears the manager in
      ' OnOwningEntityChanged.
      Return Me.OwningEntity?.GetCommonResource()
    End Function

    Protected Overrides Sub OnOwningEntityChanged(oldEntity As ISmartSenseEntity, newEntity As ISmartSenseEntity)
      MyBase.OnOwningEntityChanged(oldEntity, newEntity)
      ' The manager always follows the owning entity's common resource, so moving the component to
      ' another owner switches the manager, and detaching it sets the manager to Nothing.
      Me.SetCustomActionManager(Me.GetCommonResource()?.CustomActionManager)
    End Sub

    ''' <summary>
    ''' Validation here covers only the base property checks; the holder count range comes from the
    ''' CollectionValidationMode attribute.
    ''' </summary>
    Private Sub IValidatable_Validate() Implements IValidatable.Validate
      MyBase.ValidateProperties()
    End Sub

#End Region

    ''' <summary>
    ''' Runs the setup at most once, and only after a manager with a non-null DevicePlatform is
    ''' attached; calls made before that do nothing and can be repeated.
    ''' </summary>
    Public Sub SetupCustomActionComponent()
      If Not m_Initialized Then

        If Me.CustomActionManager?.DevicePlatform IsNot Nothing Then
          ' The flag is set before the setup runs, so a call back into this method during setup
          ' returns at once.
          m_Initialized = True
          Me.InternalSetupCustomActionComponent()
        End If
      End If
    End Sub

    Protected Overridable Sub InternalSetupCustomActionComponent()
      If Me.CustomActions?.Value IsNot Nothing Then

        ' Unregisters and then registers again, so calling this more than once never attaches the
        ' collection handlers twice, and every holder already present gets the filter delegate.
        Me.RefreshCustomActionsCollectionHandlers()

        ' Pads the list up to MinCustomActions holders, each inserted at index 0. With the current
        ' minimum of zero the count is never below it, so no holder is added.
        For i As Integer = Me.CustomActions.Value.Count To MinCustomActions - 1
          Me.AddCustomActionToCollection(Me.CustomActions, GetType(SmartSenseEntityCustomActionHolder), 0)
        Next

        ' Assignments run before the attributes are updated, so each holder's management flag
        ' already matches Enabled when the operational state is set.
        Me.AssignCustomActions()
        Me.UpdateConfigurationAttributes()
        Me.Save()
      End If
    End Sub

    ''' <summary>
    ''' A change is handled only when it does not come from this class itself, the root event really
    ''' changed a value, and the object is not being deserialized.
    ''' </summary>
    Protected Function ShouldHandleChange(e As PropertyValueChangedEventArgs) As Boolean
      If m_ManualChange Then
        Return False
      End If

      If Not e.RootEvent.ValueChanged Then
        Return False
      End If

      If Me.InDeserializationProcess Then
        Return False
      End If

      Return True
    End Function

    ''' <summary>
    ''' Attribute updates are skipped during deserialization and while an update is in progress.
    ''' </summary>
    Protected Function ShouldHandleAttributes() As Boolean
      If Me.InDeserializationProcess Then
        Return False
      End If

      If Me.InUpdate Then
        Return False
      End If

      Return True
    End Function

    Protected Overrides Sub OnPropertyChanged(e As PropertyValueChangedEventArgs)
      ' When the whole collection object is replaced, handlers move from the old collection to the
      ' new one. This runs before the ShouldHandleChange check, so it also happens during
      ' deserialization and during changes this class makes itself.
      If e.RootEvent.Property Is Me.CustomActions AndAlso e.RootEvent.ValueChanged Then
        If e.OldValue IsNot Nothing Then
          Me.UnregisterCustomActionCollectionHandlers(CType(e.OldValue, ObjectPropertyContainerCollection(Of SmartSenseEntityCustomActionHolder)))
        End If
        If e.NewValue IsNot Nothing Then
          Me.RegisterCustomActionCollectionHandlers(CType(e.NewValue, ObjectPropertyContainerCollection(Of SmartSenseEntityCustomActionHolder)))
        End If
      End If

      If Me.ShouldHandleChange(e) Then
        ' The guard is set before the Select Case and, in Finally, reset to False rather than to
        ' its earlier value.
        m_ManualChange = True

        Try
          ' Select Case True runs only the first branch whose condition holds. A change to Enabled
          ' reassigns the holders, and a change reported on the CustomActions property refreshes
          ' what each holder may select.
          Select Case True
            Case e.RootEvent.Property Is Me.Enabled
              Me.UpdateConfigurationAfterEnabledChanged()
            Case e.Property Is Me.CustomActions
              Me.RefreshAvailableCustomActions()
          End Select

        Finally
          m_ManualChange = False
        End Try
      End If

      MyBase.OnPropertyChanged(e)
    End Sub

    ''' <summary>
    ''' The holders always follow Enabled, while the operational attribute is left alone during
    ''' deserialization or an update.
    ''' </summary>
    Private Sub UpdateConfigurationAfterEnabledChanged()
      Me.AssignCustomActions()

      If Me.ShouldHandleAttributes() Then
        Me.UpdateCustomActionsOperationalState()
      End If
    End Sub

    ''' <summary>
    ''' The ManageableCollection attribute names this method as the one that adds content. It
    ''' inserts one holder at the given index, and the collection's Inserted event then gives the
    ''' holder its filter and its management flag through OnCustomActionAdded.
    ''' </summary>
    Protected Sub AddCustomActionToCollection(prop As ObjectProperty, elementType As Type, index As Integer)
      ' The earlier guard value is saved and restored, not cleared, so calling this from inside
      ' another guarded section keeps the outer guard in place.
      Dim previousManualChange As Boolean = m_ManualChange
      m_ManualChange = True

      Try

        Dim customActionHolder As New SmartSenseEntityCustomActionHolder("Custom Action")
        Me.CustomActions.Value.Insert(index, customActionHolder)
      Finally
        m_ManualChange = previousManualChange
      End Try
    End Sub

    Private Sub RefreshCustomActionsCollectionHandlers()
      Me.UnregisterCustomActionCollectionHandlers(Me.CustomActions.Value)
      Me.RegisterCustomActionCollectionHandlers(Me.CustomActions.Value)
    End Sub

    Private Sub RegisterCustomActionCollectionHandlers(collection As ObjectPropertyContainerCollection(Of SmartSenseEntityCustomActionHolder))
      AddHandler collection.Inserted, AddressOf Me.OnCustomActionAdded
      AddHandler collection.Removed, AddressOf Me.OnCustomActionRemoved

      ' Every holder in the collection gets this component's filter, so the ids the holders can
      ' choose stay unique across the list.
      For Each customActionHolder As SmartSenseCustomActionHolder In collection
        customActionHolder.CustomActionsFilterDelegate = AddressOf Me.OnFilterCustomActions
      Next
    End Sub

    Private Sub UnregisterCustomActionCollectionHandlers(collection As ObjectPropertyContainerCollection(Of SmartSenseEntityCustomActionHolder))
      RemoveHandler collection.Inserted, AddressOf Me.OnCustomActionAdded
      RemoveHandler collection.Removed, AddressOf Me.OnCustomActionRemoved

      ' Clearing the filter lets a holder that left this collection list every action again.
      For Each customActionHolder As SmartSenseCustomActionHolder In collection
        customActionHolder.CustomActionsFilterDelegate = Nothing
      Next
    End Sub

    Private Sub OnCustomActionAdded(sender As Object, e As PowerListEventArgs(Of SmartSenseEntityCustomActionHolder))
      ' During deserialization the holders are restored as they are; their filters are attached
      ' later by the setup.
      If Not Me.InDeserializationProcess Then

        Dim previousManualChange As Boolean = m_ManualChange
        m_ManualChange = True

        Try
          Dim customActionHolder As SmartSenseCustomActionHolder = e.Element
          If customActionHolder IsNot Nothing Then

            customActionHolder.CustomActionsFilterDelegate = AddressOf Me.OnFilterCustomActions
            ' A new holder gets the component's Enabled value as its management flag at once, so
            ' it acquires ids only while the component is enabled.
            Me.AssignCustomAction(customActionHolder)
          End If

        Finally
          m_ManualChange = previousManualChange
        End Try
      End If
    End Sub

    Private Sub OnCustomActionRemoved(sender As Object, e As PowerListEventArgs(Of SmartSenseEntityCustomActionHolder))
      If Not Me.InDeserializationProcess Then

        Dim previousManualChange As Boolean = m_ManualChange
        m_ManualChange = True

        Try
          Dim customActionHolder As SmartSenseCustomActionHolder = e.Element
          If customActionHolder IsNot Nothing Then
            customActionHolder.CustomActionsFilterDelegate = Nothing
            ' The removed holder's id is free now, so the other holders are notified to pick up
            ' the changed filter result.
            Me.RefreshAvailableCustomActions()
          End If

        Finally
          m_ManualChange = previousManualChange
        End Try
      End If
    End Sub

    Private Sub RefreshAvailableCustomActions()
      For Each customActionHolder As SmartSenseCustomActionHolder In Me.CustomActions.Value
        ' Raises a value-changed notification on each holder's selection without changing the
        ' value.
        customActionHolder.ReferenceIndexProperty.NotifyValueChanged(customActionHolder.ReferenceIndexProperty, Nothing)
      Next
    End Sub

    ''' <summary>
    ''' Removes, in place, every candidate whose id another holder in this list has selected. The
    ''' current holder and the -1 entry are never removed. Example: holders A=3 and B=5; for A the
    ''' list {-1,3,5,7} becomes {-1,3,7}.
    ''' </summary>
    Private Sub OnFilterCustomActions(allCustomActions As List(Of PropertyEnumMember), currentReferenceHolder As ISmartSenseReferenceHolder)
      Dim currentCustomActionHolder As SmartSenseCustomActionHolder = TryCast(currentReferenceHolder, SmartSenseCustomActionHolder)
      Dim customActionsToRemove As New List(Of PropertyEnumMember)()

      For Each customAction As PropertyEnumMember In allCustomActions
        If customAction.NumericValue <> -1 Then
          For Each customActionHolder As SmartSenseCustomActionHolder In Me.CustomActions.Value
            If customActionHolder IsNot currentCustomActionHolder Then
              If customAction.NumericValue = customActionHolder.ReferenceIndexProperty.Value Then
                customActionsToRemove.Add(customAction)
              End If
            End If
          Next
        End If
      Next

      ' Candidates are collected first and removed afterwards, because the list cannot change
      ' while it is being enumerated. An id chosen by two other holders is queued twice, and the
      ' second Remove finds nothing and leaves the list as it is.
      For Each customActionToRemove As PropertyEnumMember In customActionsToRemove
        allCustomActions.Remove(customActionToRemove)
      Next
    End Sub

    Protected Overridable Sub UpdateConfigurationAttributes()
      Me.UpdateOperationalStates()
    End Sub

    Private Sub UpdateOperationalStates()
      Me.UpdateCustomActionsOperationalState()
    End Sub

    Private Sub UpdateCustomActionsOperationalState()
      ' An enabled component marks its holder list as operational. A disabled one marks it
      ' Disabled, so the list stays visible but cannot be used.
      If Me.Enabled.Value Then
        Me.CustomActions.AddAttribute(New OperationalAttribute(True))
      Else
        Me.CustomActions.AddAttribute(New OperationalAttribute(False, PropertyOperationState.Disabled))
      End If
    End Sub

    Private Sub AssignCustomActions()
      For Each customActionHolder As SmartSenseEntityCustomActionHolder In Me.CustomActions.Value
        Me.AssignCustomAction(customActionHolder)
      Next
    End Sub

    Private Sub AssignCustomAction(customActionHolder As SmartSenseCustomActionHolder)
      ' Setting this flag runs the holder's OnCustomActionManagementEnabledChanged, which acquires
      ' or releases the holder's current id on the manager.
      customActionHolder.ReferenceManagementEnabledProperty.Value = Me.Enabled.Value
    End Sub

  End Class

  Public Class SmartSenseCustomActionComponentXmlWriter
    Inherits ComponentXmlWriter

#Region "Properties"
    ''' <summary>
    ''' Gives typed access to the component being written by casting the base writer's object.
    ''' </summary>
    Public Overloads Property ObjectToWrite As SmartSenseCustomActionComponent
      Get
        Return DirectCast(MyBase.ObjectToWrite, SmartSenseCustomActionComponent)
      End Get
      Set(value As SmartSenseCustomActionComponent)
        MyBase.ObjectToWrite = value
      End Set
    End Property
#End Region

#Region "Life cycle"
    Public Sub New()
      MyBase.New()
    End Sub

    Public Overrides Function CanWrite(objectType As Type) As Boolean
      ' Also accepts subclasses of the component.
      Return GetType(SmartSenseCustomActionComponent).IsAssignableFrom(objectType)
    End Function

#End Region

#Region "XML Export"
    Protected Overrides Sub WritePropertyToXmlNode(prop As ObjectProperty, node As XmlNode)
      ' force is True only for the CustomActions property.
      Dim force As Boolean = 1 = If(prop Is Me.ObjectToWrite.CustomActions, 1, 0)

      ' The holder list is left out only while a CRC is computed for a disabled component; other
      ' properties, and the list at any other time, are always written. Example: CustomActions,
      ' CRC running, Enabled False gives no output; the same with Enabled True writes it.
      If Not force OrElse Not Me.ObjectToWrite.IsComputingConfigurationCrcData OrElse Me.ObjectToWrite.Enabled.Value Then
        MyBase.WritePropertyToXmlNode(prop, node)
      End If
    End Sub

#End Region

  End Class


  ''' <summary>
  ''' Stores one selected custom action id and, while management is enabled, holds that id on the
  ''' manager. It also builds the list of choices offered for the id.
  ''' </summary>
  <Serializable(), ObjectXmlWriter(GetType(SmartSenseCustomActionHolderXmlWriter))>
  Public Class SmartSenseCustomActionHolder
    Inherits Braretix.Shared.Properties.Component
    Implements ISmartSenseCustomActionUser, ISmartSenseReferenceHolder

#Region "Nested"
    Private Const CustomActionQueryEnumerationMethod As String = "OnQueryCustomActionEnumeration"
    ''' <summary>
    ''' -1 means no action is selected. This id is never acquired or released on a manager, and the
    ''' component's filter never removes it.
    ''' </summary>
    Public Const UnspecifiedCustomActionId As Integer = -1
#End Region

#Region "Fields"
    <NonSerialized> Private m_ManualChange As Boolean
    <NonSerialized> Private m_CustomActionManager As SmartSenseCustomActionManager
    ''' <summary>
    ''' Set by the owning component. It is called with the candidate list and this holder, and it
    ''' may remove members from the list in place.
    ''' </summary>
    <NonSerialized> Private m_CustomActionsFilterDelegate As Action(Of List(Of PropertyEnumMember), ISmartSenseReferenceHolder)
#End Region

#Region "Interfaces"
    Private ReadOnly Property ISmartSenseCustomActionUser_Name As String Implements ISmartSenseCustomActionUser.Name
      Get
        ' Reports the name of the nearest owning entity, or an empty string when the holder has no
        ' such owner.
        Return Me.GetUserEntityName()
      End Get
    End Property
#End Region

#Region "Properties"
    ''' <summary>
    ''' The holder's own name is kept out of the XML and marked not operational, so only the
    ''' selection and the flag describe the holder.
    ''' </summary>
    <XmlVisible(False)>
    <Operational(False, PropertyOperationState.NotWritten Or PropertyOperationState.Disabled)>
    Public Overrides ReadOnly Property Name As GenericProperty(Of String)
      Get
        Return MyBase.Name
      End Get
    End Property

    <Category("Custom action")>
    <DisplayName("")>
    <DefaultValue(-1)>
    <CustomEnumProvider(CustomActionQueryEnumerationMethod, False, False)>
    <BindableProperty(False)>
    Public ReadOnly Property ReferenceIndexProperty As GenericProperty(Of Integer) Implements ISmartSenseReferenceHolder.ReferenceIndexProperty
      Get
        Return DirectCast(Me.Properties("CustomActionId"), GenericProperty(Of Integer))
      End Get
    End Property

    <Browsable(False)>
    <DefaultValue(True)>
    <Cancellable(False)>
    Public ReadOnly Property ReferenceManagementEnabledProperty As GenericProperty(Of Boolean) Implements ISmartSenseReferenceHolder.ReferenceManagementEnabledProperty
      Get
        Return DirectCast(Me.Properties("CustomActionManagementEnabled"), GenericProperty(Of Boolean))
      End Get
    End Property

    Public Property CustomActionsFilterDelegate As Action(Of List(Of PropertyEnumMember), ISmartSenseReferenceHolder)
      Get
        Return m_CustomActionsFilterDelegate
      End Get
      Set(value As Action(Of List(Of PropertyEnumMember), ISmartSenseReferenceHolder))
        m_CustomActionsFilterDelegate = value
      End Set
    End Property

    Protected Property ManualChange As Boolean
      Get
        Return m_ManualChange
      End Get
      Set(value As Boolean)
        m_ManualChange = value
      End Set
    End Property

    Public ReadOnly Property CustomActionManager As SmartSenseCustomActionManager
      Get
        Return m_CustomActionManager
      End Get
    End Property

    Public ReadOnly Property IsComputingConfigurationCrcData As Boolean
      Get
        Dim provider As ISmartSenseConfigurationCrcDataProvider = Me.NearestOwner(Of ISmartSenseConfigurationCrcDataProvider)()
        If provider Is Nothing Then
          Return False
        Else
          Return provider.IsComputingConfigurationCrcData
        End If
      End Get
    End Property
#End Region

#Region "Life cycle"
    Public Sub New(name As String)
      MyBase.New(name)
    End Sub

    Public Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
    End Sub

    Protected Overrides Sub InitializeProperties()
      MyBase.InitializeProperties()
      Me.AddProperty(New GenericProperty(Of Integer)(Me, "CustomActionId"))
      Me.AddProperty(New GenericProperty(Of Boolean)(Me, "CustomActionManagementEnabled"))
    End Sub

    Public Sub SetCustomActionManager(customActionManager As SmartSenseCustomActionManager)
      If Not Object.ReferenceEquals(m_CustomActionManager, customActionManager) Then
        Dim old As SmartSenseCustomActionManager = m_CustomActionManager
        m_CustomActionManager = customActionManager
        Me.OnCustomActionManagerChanged(old, customActionManager)
      End If
    End Sub

    ''' <summary>
    ''' The held id is moved to the new manager before the event handlers move, and then the
    ''' enumeration attribute is recomputed for the new manager.
    ''' </summary>
    Protected Overridable Sub OnCustomActionManagerChanged(oldCustomActionManager As SmartSenseCustomActionManager, newCustomActionManager As SmartSenseCustomActionManager)
      Me.ReleaseAndAcquireCustomAction(oldCustomActionManager, newCustomActionManager)

      If oldCustomActionManager IsNot Nothing Then
        RemoveHandler oldCustomActionManager.CustomActionAdded, AddressOf Me.OnCustomActionAdded
        RemoveHandler oldCustomActionManager.CustomActionPropertyChanged, AddressOf Me.OnCustomActionPropertyChanged
        RemoveHandler oldCustomActionManager.CustomActionRemoved, AddressOf Me.OnCustomActionRemoved
      End If

      If newCustomActionManager IsNot Nothing Then
        AddHandler newCustomActionManager.CustomActionAdded, AddressOf Me.OnCustomActionAdded
        AddHandler newCustomActionManager.CustomActionPropertyChanged, AddressOf Me.OnCustomActionPropertyChanged
        AddHandler newCustomActionManager.CustomActionRemoved, AddressOf Me.OnCustomActionRemoved
      End If

      Me.UpdateCustomActionIdCustomEnumProviderAttribute()
    End Sub

    Private Sub ReleaseAndAcquireCustomAction(oldCustomActionManager As SmartSenseCustomActionManager, newCustomActionManager As SmartSenseCustomActionManager)
      ' Only a holder that has management enabled and a real id holds anything on a manager, so
      ' only such a holder releases and acquires here.
      If Me.ReferenceManagementEnabledProperty.Value AndAlso Me.ReferenceIndexProperty.Value <> -1 Then
        If oldCustomActionManager IsNot Nothing Then
          oldCustomActionManager.ReleaseCustomAction(Me.ReferenceIndexProperty.Value, Me)
        End If

        If newCustomActionManager IsNot Nothing Then
          newCustomActionManager.AcquireCustomAction(Me.ReferenceIndexProperty.Value, Me)
        End If
      End If
    End Sub

    Protected Overridable Sub OnCustomActionAdded(sender As Object, e As SmartSenseCustomActionEventArgs)
      Me.UpdateCustomActionIdCustomEnumProviderAttribute()
    End Sub

    Protected Overridable Sub OnCustomActionRemoved(sender As Object, e As SmartSenseCustomActionEventArgs)
      ' While management is enabled, only the choices are refreshed. Otherwise a selection that
      ' points at the removed action is reset to its default and saved, so the holder does not
      ' keep an id that no longer exists.
      If Me.ReferenceManagementEnabledProperty.Value Then
        Me.UpdateCustomActionIdCustomEnumProviderAttribute()

      ElseIf Me.IsCustomActionSelected(e.CustomAction) Then
        Me.ReferenceIndexProperty.ResetToDefault()
        Me.ReferenceIndexProperty.Save()
      End If
    End Sub

    Protected Overridable Sub OnCustomActionPropertyChanged(sender As Object, e As SmartSenseCustomActionPropertyChangedEventArgs)
      If e.RootEvent.ValueChanged Then
        ' Sets this holder's guard while it handles the manager's event, so its own
        ' OnPropertyChanged ignores changes made during handling.
        m_ManualChange = True

        Try
          Select Case True
            Case e.RootEvent.Property Is e.CustomAction.Name
              Me.OnCustomActionNameChanged(e)
          End Select

        Finally
          m_ManualChange = False
        End Try
      End If
    End Sub

    Private Sub OnCustomActionNameChanged(e As SmartSenseCustomActionPropertyChangedEventArgs)
      Dim customActionIsSelected As Boolean = False

      ' A managed holder refreshes its choices after any rename; an unmanaged holder refreshes
      ' them only when the renamed action is the one it has selected.
      If Me.ReferenceManagementEnabledProperty.Value Then
        customActionIsSelected = True
      Else
        customActionIsSelected = Me.IsCustomActionSelected(e.CustomAction)
      End If

      If customActionIsSelected Then
        Me.UpdateCustomActionIdCustomEnumProviderAttribute()
      End If
    End Sub

    Private Function IsCustomActionSelected(customAction As SmartSenseCustomAction) As Boolean
      ' A missing action never counts as selected; otherwise the holder's id is compared with the
      ' action's ActionId.
      If customAction Is Nothing Then
        Return False
      Else
        Return Me.ReferenceIndexProperty.Value = customAction.ActionId
      End If
    End Function

    Protected Overridable Function GetUserEntityName() As String
      Dim provider As ISmartSenseEntity = Me.NearestOwner(Of ISmartSenseEntity)()
      If provider Is Nothing Then
        Return String.Empty
      Else
        Return provider.Name
      End If
    End Function

    Private Function ISmartSenseReferenceHolder_GetReference() As Object Implements ISmartSenseReferenceHolder.GetReference
      Return Me.GetCustomAction()
    End Function

    ''' <summary>
    ''' Returns Nothing when no manager is attached, when management is off, or when the id is -1;
    ''' otherwise the manager resolves the id.
    ''' </summary>
    Public Function GetCustomAction() As SmartSenseCustomAction Implements ISmartSenseCustomActionUser.GetCustomAction
      If Me.CustomActionManager Is Nothing Then
        Return Nothing
      ElseIf Not Me.ReferenceManagementEnabledProperty.Value Then
        Return Nothing
      ElseIf Me.ReferenceIndexProperty.Value = UnspecifiedCustomActionId Then
        Return Nothing
      Else
        Return Me.CustomActionManager.GetCustomAction(Me.ReferenceIndexProperty.Value)
      End If
    End Function

    ''' <summary>
    ''' Lists every action of the manager, applies the owner's filter, and then, when management is
    ''' off or no manager exists, adds a placeholder if the current id was not found before
    ''' filtering.
    ''' </summary>
    Protected Function OnQueryCustomActionEnumeration(prop As ObjectProperty) As List(Of PropertyEnumMember)
      Dim result As New List(Of PropertyEnumMember)()
      Dim customActionFound As Boolean = False

      If Me.CustomActionManager IsNot Nothing Then

        For Each customAction As SmartSenseCustomAction In Me.CustomActionManager.CustomActions
          result.Add(New PropertyEnumMember(customAction.ActionId, customAction.Name.Value))

          ' This match is checked before filtering, so a current id that the filter removes still
          ' counts as found.
          If Me.ReferenceIndexProperty.Value = customAction.ActionId Then
            customActionFound = True
          End If
        Next
      End If

      Me.CustomActionsFilterDelegate?.Invoke(result, Me)

      ' The then-branch is empty: a managed holder with a manager gets only the filtered actions
      ' of the manager.
      If Me.ReferenceManagementEnabledProperty.Value AndAlso Me.CustomActionManager IsNot Nothing Then
      Else

        If Not customActionFound Then
          If Me.ReferenceIndexProperty.Value <> UnspecifiedCustomActionId Then
            ' An id the manager does not list is shown with a blank name so that it is kept, and
            ' -1 is shown as "<No action>". Example: id 4 with management off and no action 4 adds
            ' the entry (4, " ").
            result.Add(New PropertyEnumMember(Me.ReferenceIndexProperty.Value, " "))
          Else
            result.Add(New PropertyEnumMember(UnspecifiedCustomActionId, "<No action>"))
          End If
        End If
      End If

      Return result
    End Function

    Private Function ShouldHandleChange(e As PropertyValueChangedEventArgs) As Boolean
      If Me.ManualChange Then
        Return False
      End If

      ' Unlike the component's check, this one compares the old and new values, so setting a value
      ' equal to the current one is ignored.
      If Object.Equals(e.RootEvent.OldValue, e.RootEvent.NewValue) Then
        Return False
      End If

      If Me.InDeserializationProcess Then
        Return False
      End If

      Return True
    End Function

    Protected Overrides Sub OnPropertyChanged(e As PropertyValueChangedEventArgs)
      If Me.ShouldHandleChange(e) Then
        Me.ManualChange = True

        Try
          Select Case True
            ' A change to the id moves the holder's hold to the new id, and a change to the flag
            ' takes or drops the hold on the current id.
            Case e.Property Is Me.ReferenceIndexProperty
              Me.OnCustomActionIdChanged(e)

            Case e.Property Is Me.ReferenceManagementEnabledProperty
              Me.OnCustomActionManagementEnabledChanged(e)
          End Select

        Finally
          Me.ManualChange = False
        End Try
      End If

      MyBase.OnPropertyChanged(e)
    End Sub

    Private Sub OnCustomActionIdChanged(e As PropertyValueChangedEventArgs)
      ' Only a managed holder with a manager moves its hold. -1 is skipped on both sides. Example:
      ' 2 to 5 releases 2 and acquires 5, while -1 to 3 only acquires 3.
      If Me.ReferenceManagementEnabledProperty.Value AndAlso Me.CustomActionManager IsNot Nothing Then
        If e.OldValue <> UnspecifiedCustomActionId Then
          Me.CustomActionManager.ReleaseCustomAction(CType(e.OldValue, Integer), Me)
        End If

        If e.NewValue <> UnspecifiedCustomActionId Then
          Me.CustomActionManager.AcquireCustomAction(CType(e.NewValue, Integer), Me)
        End If
      End If
    End Sub

    Private Sub OnCustomActionManagementEnabledChanged(e As PropertyValueChangedEventArgs)
      ' Switching management on acquires the current id and switching it off releases it. Nothing
      ' happens when there is no manager or the id is -1. The attribute is refreshed in every
      ' case.
      If Me.CustomActionManager IsNot Nothing AndAlso Me.ReferenceIndexProperty.Value <> UnspecifiedCustomActionId Then
        If Me.ReferenceManagementEnabledProperty.Value Then
          Me.CustomActionManager.AcquireCustomAction(Me.ReferenceIndexProperty.Value, Me)
        Else
          Me.CustomActionManager.ReleaseCustomAction(Me.ReferenceIndexProperty.Value, Me)
        End If
      End If

      Me.UpdateCustomActionIdCustomEnumProviderAttribute()
    End Sub

    Private Sub UpdateCustomActionIdCustomEnumProviderAttribute()
      ' enumerationEnabled is True only while management is on and a manager is attached; it is
      ' passed as the attribute's last argument.
      Dim enumerationEnabled As Boolean = Me.ReferenceManagementEnabledProperty.Value AndAlso Me.CustomActionManager IsNot Nothing
      Me.ReferenceIndexProperty.AddAttribute(New CustomEnumProviderAttribute(CustomActionQueryEnumerationMethod, False, enumerationEnabled))
    End Sub

#End Region

  End Class


  Public Class SmartSenseCustomActionHolderXmlWriter
    Inherits ComponentXmlWriter

#Region "Properties"
    ''' <summary>
    ''' Gives typed access to the holder being written by casting the base writer's object.
    ''' </summary>
    Public Overloads Property ObjectToWrite As SmartSenseCustomActionHolder
      Get
        Return DirectCast(MyBase.ObjectToWrite, SmartSenseCustomActionHolder)
      End Get
      Set(value As SmartSenseCustomActionHolder)
        MyBase.ObjectToWrite = value
      End Set
    End Property
#End Region

#Region "Life cycle"
    Public Sub New()
      MyBase.New()
    End Sub

    Public Overrides Function CanWrite(objectType As Type) As Boolean
      Return GetType(SmartSenseCustomActionHolder).IsAssignableFrom(objectType)
    End Function

#End Region

#Region "XML Export"
    Protected Overrides Sub WritePropertyToXmlNode(prop As ObjectProperty, node As XmlNode)
      ' The id is left out only while a CRC is being computed; at all other times every property
      ' is written.
      If Not 1 = If(prop Is Me.ObjectToWrite.ReferenceIndexProperty, 1, 0) OrElse Not Me.ObjectToWrite.IsComputingConfigurationCrcData Then
        MyBase.WritePropertyToXmlNode(prop, node)
      End If
    End Sub

    Protected Overrides Sub WriteVirtualPropertiesToXmlNode(node As XmlNode)
      MyBase.WriteVirtualPropertiesToXmlNode(node)

      ' This CRC output is added only during a CRC computation, so the normal XML export never
      ' contains it.
      If Me.ObjectToWrite.IsComputingConfigurationCrcData Then
        ' Include the CRC of the associated custom action, if any
        Dim customAction As SmartSenseCustomAction = Me.ObjectToWrite.GetCustomAction()
        If customAction IsNot Nothing Then
          Dim element As XmlElement = XmlTools.AppendElement(node, "CustomActionCrc")
          ' The CRC is written as the decimal text of the action's ComputeConfigurationCrc result.
          ' No element is added when GetCustomAction returns Nothing, for example when management
          ' is off or the id is -1.
          element.InnerText = customAction.ComputeConfigurationCrc().ToString()
        End If
      End If
    End Sub

#End Region

  End Class

End Namespace
