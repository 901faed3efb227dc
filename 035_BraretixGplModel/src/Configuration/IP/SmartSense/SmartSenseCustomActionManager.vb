#Region " Imports "

Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports System.Xml.Serialization
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Shared.Collections
Imports Braretix.Shared.ExceptionHandling
Imports Braretix.Shared.ObjectWrite
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Serialization
Imports Braretix.Shared.StateManagement
Imports Braretix.Shared.Tools
Imports Braretix.Shared.Xml

#End Region

Namespace Configuration.IP.SmartSense

  ''' <summary>
  ''' Owns the custom actions of one common resource. It hands out action ids in the range 0..255,
  ''' keeps names unique and records which users hold each action. It also keeps a snapshot so edits
  ''' can be saved or rolled back.
  ''' </summary>
  <Serializable()>
  Public Class SmartSenseCustomActionManager
    Inherits SerializableObject
    Implements IResourceManagerProvider
    Implements ICancellableState

#Region " Constants "

    ''' <summary>
    ''' The range is inclusive, so 256 ids exist in all, which is the count named in the
    ''' exhausted-ids exception.
    ''' </summary>
    Public Const MinimumActionId As Integer = 0
    Public Const MaximumActionId As Integer = 255

#End Region

#Region " Fields "

    <Braretix.Shared.Serialization.XmlElementName("SmartSenseCommonResource")>
    Private m_CommonResource As SmartSenseCommonResource

    ''' <summary>
    ''' This is the allocation cursor. It is serialized, so after a load the search resumes where it
    ''' stopped instead of at 0.
    ''' </summary>
    <Braretix.Shared.Serialization.XmlElementName("NextActionId")>
    Private m_NextActionId As Integer

    <Braretix.Shared.Serialization.XmlElementName("SmartSenseCustomActions")>
    Private m_CustomActions As SmartSenseCustomActionCollection

    ''' <summary>
    ''' While True, ids are not range-checked on insert. Ids that come back from a file are taken as
    ''' they are.
    ''' </summary>
    <NonSerialized()>
    Private m_InDeserializationProcess As Boolean

    <NonSerialized()>
    Private m_ActionIdSyncLock As New Object

    ''' <summary>
    ''' This baseline holds references to the actions only. Property edits on an action do not show
    ''' up in it, so they are detected through CustomActions.HasChanged instead.
    ''' </summary>
    <NonSerialized()>
    Private m_OldValueItems As List(Of SmartSenseCustomAction)

#End Region

#Region " Properties "

    Public ReadOnly Property DevicePlatform As Platform
      Get
        ' Returns Nothing whenever any link from the common resource up to the project is missing.
        Return If(Project Is Nothing, Nothing, Project.DevicePlatform)
      End Get
    End Property

    Public ReadOnly Property Project As Project
      Get
        Return If(ResourceManager Is Nothing, Nothing, ResourceManager.Project)
      End Get
    End Property

    Public ReadOnly Property ResourceManager As Braretix.Gpl.Model.Configuration.ResourceManager Implements IResourceManagerProvider.ResourceManager
      Get
        Return If(CommonResource Is Nothing, Nothing, CommonResource.ResourceManager)
      End Get
    End Property

    Public ReadOnly Property CommonResource As SmartSenseCommonResource
      Get
        Return m_CommonResource
      End Get
    End Property

    Public ReadOnly Property CustomActions As SmartSenseCustomActionCollection
      Get
        Return m_CustomActions
      End Get
    End Property

#End Region

#Region " Events Declaration "

    ''' <summary>
    ''' Occurs when a custom action object has been added to the current <see cref="SmartSenseCustomActionManager"/>.
    ''' </summary>
    Public Event CustomActionAdded(sender As Object, e As SmartSenseCustomActionEventArgs)

    ''' <summary>
    ''' Occurs when a custom action object has been modified in the current <see cref="SmartSenseCustomActionManager"/>.
    ''' </summary>
    Public Event CustomActionPropertyChanged(sender As Object, e As SmartSenseCustomActionPropertyChangedEventArgs)

    ''' <summary>
    ''' Occurs when a custom action object has been removed from the current <see cref="SmartSenseCustomActionManager"/>.
    ''' </summary>
    Public Event CustomActionRemoved(sender As Object, e As SmartSenseCustomActionEventArgs)

    ''' <summary>
    ''' Occurs when a new <see cref="ISmartSenseCustomActionUser"/> has been added to the current <see cref="SmartSenseCustomActionManager"/>.
    ''' </summary>
    Public Event CustomActionUserAdded(sender As Object, e As SmartSenseCustomActionUserAddedEventArgs)

    ''' <summary>
    ''' Occurs when a <see cref="ISmartSenseCustomActionUser"/> has been removed from the current <see cref="SmartSenseCustomActionManager"/>.
    ''' </summary>
    Public Event CustomActionUserRemoved(sender As Object, e As SmartSenseCustomActionUserRemovedEventArgs)

#End Region

#Region " Construction/Destruction "

    ''' <summary>
    ''' Constructor.
    ''' </summary>
    Public Sub New(commonResource As SmartSenseCommonResource)
      MyBase.New()

      'Assign the common resource to its property
      m_CommonResource = commonResource

      ' Project is reached through CommonResource.ResourceManager. If either is Nothing at this
      ' point, no platform subscription is made.
      If Project IsNot Nothing Then
        AddHandler Project.DevicePlatformChanged, AddressOf OnProjectDevicePlatformChanged
      End If

      'Instantiate the custom actions collection
      m_CustomActions = New SmartSenseCustomActionCollection()
      'Set the collection's owner to the current object (must be done before subscribing to events)
      m_CustomActions.SetOwner(Me)
      'Every custom action's name must be unique
      m_CustomActions.EnsureNamesUnique = True
      'Subscribe to events
      AddHandler m_CustomActions.Inserting, AddressOf OnSmartSenseCustomActionAdding
      ' The Inserting handler checks the id range and this one takes ownership, so both must be
      ' hooked before any action is added.
      AddHandler m_CustomActions.Inserted, AddressOf OnSmartSenseCustomActionAdded
      AddHandler m_CustomActions.ItemPropertyChanged, AddressOf OnSmartSenseCustomActionItemPropertyChanged
      AddHandler m_CustomActions.Removed, AddressOf OnSmartSenseCustomActionRemoved

      'Backup the custom actions
      BackupCustomActions()
    End Sub

    ''' <summary>
    ''' Constructor.
    ''' </summary>
    ''' <param name="info">Serialized data.</param>
    ''' <param name="context">Streaming context.</param>
    Protected Sub New(info As SerializationInfo, context As StreamingContext)
      MyBase.New(info, context)

      ' Only the base fields are restored here. The collection and its handlers are wired in
      ' SetObjectData.
      Dim deserializationContext = TryCast(context.Context, DeserializationStreamingContext)
      If deserializationContext Is Nothing Then
        'Sometimes the deserialization streaming context isn't carried to the root object.
        'Try to get a valid deserialization context using the injection monitor.
        DeserializationStreamingContextInjectionMonitor.TryGetDeserializationStreamingContext(deserializationContext)
      End If

      ' If no context is found, the flag stays False, so loaded ids are range-checked and no
      ' baseline is taken on completion.
      If deserializationContext IsNot Nothing Then
        m_InDeserializationProcess = True

        'We must know at the end of the deserialization process that Custom Actions have been deserialized.
        deserializationContext.RegisterDeserializationProcessCompletedCallback(AddressOf OnDeserializationProcessCompleted)
      End If
    End Sub

#End Region

#Region " Event Handlers "

    ''' <summary>
    ''' Invoked when the project device platform has changed.
    ''' </summary>
    ''' <param name="sender">
    ''' The source of the event.
    ''' </param>
    ''' <param name="e">
    ''' A <see cref="EventArgs"/> that contains the event data.
    ''' </param>
    Private Sub OnProjectDevicePlatformChanged(sender As Object, e As EventArgs)

      For Each customAction In CustomActions
        customAction.ChangeDevicePlatform(DevicePlatform)
      Next
    End Sub

#End Region

#Region " Setup Methods "

    ''' <summary>
    ''' Allow to setup and validate every custom action in the current <see cref="SmartSenseCustomActionManager"/>.
    ''' </summary>
    Public Sub SetupCustomActions()
      For Each action As SmartSenseCustomAction In CustomActions
        action.SetupCustomAction()
      Next
    End Sub

#End Region

#Region " Methods "

    ''' <summary>
    ''' Raises the <see cref="CustomActionAdded"/> event.
    ''' </summary>
    ''' <param name="e">A <see cref="SmartSenseCustomActionEventArgs"/> that contains the event data.</param>
    Protected Overridable Sub OnCustomActionAdded(e As SmartSenseCustomActionEventArgs)
      RaiseEvent CustomActionAdded(Me, e)
    End Sub

    ''' <summary>
    ''' Raises the <see cref="CustomActionPropertyChanged"/> event.
    ''' </summary>
    ''' <param name="e">A <see cref="SmartSenseCustomActionPropertyChangedEventArgs"/> that contains the event data.</param>
    Protected Overridable Sub OnCustomActionPropertyChanged(e As SmartSenseCustomActionPropertyChangedEventArgs)
      RaiseEvent CustomActionPropertyChanged(Me, e)
    End Sub

    ''' <summary>
    ''' Raises the <see cref="CustomActionRemoved"/> event.
    ''' </summary>
    ''' <param name="e">A <see cref="SmartSenseCustomActionEventArgs"/> that contains the event data.</param>
    Protected Overridable Sub OnCustomActionRemoved(e As SmartSenseCustomActionEventArgs)
      RaiseEvent CustomActionRemoved(Me, e)
    End Sub

    ''' <summary>
    ''' Once the deserialization process has been completed.
    ''' </summary>
    ''' <param name="context">The streaming context.</param>
    Protected Overridable Sub OnDeserializationProcessCompleted(context As DeserializationStreamingContext)
      ' Clearing the flag turns range validation back on for later inserts. The backup makes the
      ' loaded state the reference that HasChanged compares against.
      m_InDeserializationProcess = False
      BackupCustomActions()
    End Sub

    ''' <summary>
    ''' Offers to modify the serialization object data processed by the current object.
    ''' </summary>
    ''' <param name="info">The object data to serialize.</param>
    Protected Overrides Sub SetObjectData(info As System.Runtime.Serialization.SerializationInfo)
      MyBase.SetObjectData(info)

      ' This runs after MyBase.SetObjectData, which fills m_CommonResource, so Project can be
      ' resolved here.
      If Project IsNot Nothing Then
        AddHandler Project.DevicePlatformChanged, AddressOf OnProjectDevicePlatformChanged
      End If

      'Check that CustomActions are not nothing and that the configuration has not
      'been manually edited to produce Custom Actions not assigned to a Smart Sense controller.
      If m_CustomActions Is Nothing Then m_CustomActions = New SmartSenseCustomActionCollection()

      'Set the collection's owner to the current object (must be done before subscribing to events)
      m_CustomActions.SetOwner(Me)

      'Every custom action's name must be unique
      m_CustomActions.EnsureNamesUnique = True

      'Subscribe to events
      AddHandler m_CustomActions.Inserting, AddressOf OnSmartSenseCustomActionAdding
      AddHandler m_CustomActions.Inserted, AddressOf OnSmartSenseCustomActionAdded
      AddHandler m_CustomActions.ItemPropertyChanged, AddressOf OnSmartSenseCustomActionItemPropertyChanged
      AddHandler m_CustomActions.Removed, AddressOf OnSmartSenseCustomActionRemoved
    End Sub

    ''' <summary>
    ''' Invoked when a custom action is being added to the current <see cref="SmartSenseCustomActionManager"/>.
    ''' </summary>
    ''' <param name="sender">The custom action collection.</param>
    ''' <param name="e">The event's data.</param>
    Private Sub OnSmartSenseCustomActionAdding(sender As Object, e As CancelPowerListEventArgs(Of SmartSenseCustomAction))

      ' An IndexOutOfRangeException thrown here goes out to the caller of Add.
      If Not m_InDeserializationProcess Then
        'Make sure that the action id is in the range [0..255]
        ValidateCustomActionIdRange(e.Element)
      End If
    End Sub

    ''' <summary>
    ''' Invoked when a custom action has been added to the current <see cref="SmartSenseCustomActionManager"/>.
    ''' </summary>
    ''' <param name="sender">The custom action collection.</param>
    ''' <param name="e">The event's data.</param>
    Private Sub OnSmartSenseCustomActionAdded(sender As Object, e As PowerListEventArgs(Of SmartSenseCustomAction))
      'Assign the current object as the owner
      e.Element.SetCustomActionManager(Me, True)

      'Notify other objects that we added a new custom action.
      OnCustomActionAdded(New SmartSenseCustomActionEventArgs(e.Element))
    End Sub

    ''' <summary>
    ''' Invoked when a custom action has an item whose property has been changed in the current <see cref="SmartSenseCustomActionManager"/>.
    ''' </summary>
    ''' <param name="sender">The custom action collection.</param>
    ''' <param name="e">The event's data.</param>
    Private Sub OnSmartSenseCustomActionItemPropertyChanged(sender As Object, e As ItemPropertyValueChangedEventArgs)
      ' The action is looked up by index in the collection, so e.ItemIndex must still refer to the
      ' changed item when this runs.
      Dim customAction = CustomActions(e.ItemIndex)

      If customAction IsNot Nothing Then
        'Notify other objects that we've changed a custom action
        OnCustomActionPropertyChanged(New SmartSenseCustomActionPropertyChangedEventArgs(customAction, e.Property, e, e.OldValue, e.NewValue))
      End If
    End Sub

    ''' <summary>
    ''' Invoked when a custom action has been removed from the current <see cref="SmartSenseCustomActionManager"/>.
    ''' </summary>
    ''' <param name="sender">The custom action collection.</param>
    ''' <param name="e">The event's data.</param>
    Private Sub OnSmartSenseCustomActionRemoved(sender As Object, e As PowerListEventArgs(Of SmartSenseCustomAction))

      'Notify other objects that we deleted a custom action
      OnCustomActionRemoved(New SmartSenseCustomActionEventArgs(e.Element))

      'If the custom action was reloaded from a configuration file. Try to release it so that it can be reused by another custom action.
      For i = e.Element.Users.Count - 1 To 0 Step -1
        e.Element.Users.Remove(e.Element.Users(i))
      Next

      'Remove the current object as the owner
      e.Element.SetCustomActionManager(Nothing, False)

    End Sub

    ''' <summary>
    ''' Accesses a <see cref="SmartSenseCustomAction"/> in the <see cref="SmartSenseCustomActionManager"/> using its name.
    ''' </summary>
    ''' <param name="name">The name of the custom action.</param>
    ''' <returns>The <see cref="SmartSenseCustomAction"/> with the same name if found, else will return null.</returns>
    Public Function GetCustomAction(name As String) As SmartSenseCustomAction
      ' The match is case-insensitive, so "Fan" and "FAN" count as the same name. The first match
      ' is returned.
      Return CustomActions.FirstOrDefault(Function(g) String.Equals(g.Name.Value, name, StringComparison.InvariantCultureIgnoreCase))
    End Function

    ''' <summary>
    ''' Access a <see cref="SmartSenseCustomAction"/> in the <see cref="SmartSenseCustomActionManager"/> using its actionId.
    ''' </summary>
    ''' <param name="actionId">The <see cref="SmartSenseCustomAction"/> actionId.</param>
    ''' <returns>The <see cref="SmartSenseCustomAction"/> with the same actionId if found, else will return nothing.</returns>
    Public Function GetCustomAction(actionId As Integer) As SmartSenseCustomAction
      Return CustomActions.FirstOrDefault(Function(g) g.ActionId = actionId)
    End Function

    ''' <summary>
    ''' Returns the smallest action id available in the <see cref="SmartSenseCustomActionManager"/>.
    ''' This function is thread safe.
    ''' </summary>
    ''' <returns>The smallest action id available in the <see cref="SmartSenseCustomActionManager"/>.</returns>
    Public Function GetNextAvailableActionId() As Integer
      SyncLock m_ActionIdSyncLock
        Dim actionId As Integer
        ' The upper bound is 256, one past the maximum. If no free id is found at or above the
        ' cursor, actionId ends at 256 or 257, and the check below then wraps the search.
        For actionId = m_NextActionId To MaximumActionId + 1
          If Not CustomActionExists(actionId) Then Exit For
        Next

        If actionId > MaximumActionId Then
          ' The wrap-around search covers 0 up to and including the cursor. If none is free,
          ' actionId ends one past m_NextActionId and the exception is thrown.
          For actionId = 0 To m_NextActionId Step 1
            If Not CustomActionExists(actionId) Then Exit For
          Next

          If actionId > m_NextActionId Then
            Throw New NoMoreSmartSenseCustomActionAvailableException($"No more custom action available. Maximum is {MaximumActionId + 1}.")
          End If
        End If

        ' The cursor never goes past 255. Example: with cursor 254 and ids 254 and 255 taken but 3
        ' free, the first loop reaches 256, the wrap finds 3, and the cursor becomes 4. Handing
        ' out 255 leaves the cursor at 255.
        If actionId = MaximumActionId Then
          m_NextActionId = MaximumActionId
        Else
          m_NextActionId = actionId + 1
        End If

        Return actionId
      End SyncLock
    End Function

    ''' <summary>
    ''' Most of the time, user don't want a unique custom action name. However, it is not the case for us.
    ''' This function will simply return a unique custom action name from the given name if it has been registered more than once in the current <see cref="SmartSenseCustomActionManager"/>.
    ''' </summary>
    ''' <param name="name">Name of the Custom Action to check.</param>
    ''' <returns>The unique custom action name.</returns>
    Public Function GetUniqueCustomActionName(name As String) As String
      'Use the default custom action name if the given name is empty
      If String.IsNullOrEmpty(name) Then name = "Custom Action"

      ' The name is returned unchanged when no action already has it (case-insensitive).
      Dim uniqueName = name

      'Get the incremental identifier
      Dim incrementalIdentifier = SmartSenseIncrementalIdentifier.GetIncrementalIdentifier(name)

      'Iterate until the custom action name is unique
      If Not incrementalIdentifier.Index.HasValue Then incrementalIdentifier.Index = 0
      Do While GetCustomAction(uniqueName) IsNot Nothing
        ' A name with no index starts at 0, so the first candidate tried uses index 1.
        incrementalIdentifier.Index += 1
        uniqueName = incrementalIdentifier.ToString()
      Loop

      Return uniqueName
    End Function

    ''' <summary>
    ''' Add a custom action to the <see cref="SmartSenseCustomActionManager"/>.
    ''' No action id is required, the object will take care of it.
    ''' </summary>
    ''' <param name="customAction">The custom action to add.</param>
    Public Sub AddCustomAction(customAction As SmartSenseCustomAction)
      AddCustomAction(customAction, False)
    End Sub

    ''' <summary>
    ''' Add a custom action to the <see cref="SmartSenseCustomActionManager"/>.
    ''' Offers to obtain the next action id available or to override the action id already set in the custom action object.
    ''' </summary>
    ''' <param name="customAction">The custom action to add.</param>
    ''' <param name="acquireNextId">True to obtain the next action id available, else false to use the custom action action id.</param>
    Public Sub AddCustomAction(customAction As SmartSenseCustomAction, acquireNextId As Boolean)

      ' The id is changed before Add so that the Inserting range check sees the new id.
      If acquireNextId Then
        'Generate the next available action id for this custom action
        customAction.ChangeActionId(GetNextAvailableActionId())
        m_CustomActions.Add(customAction)
      Else
        'Remove any duplicate item.
        'Usefull when importing a current action.
        Dim currentCustomAction = GetCustomAction(customAction.ActionId)

        ' An existing action with the same id is replaced. Its removal raises CustomActionRemoved
        ' before the new action is added.
        If currentCustomAction IsNot Nothing Then
          m_CustomActions.Remove(currentCustomAction)
        End If

        m_CustomActions.Add(customAction)
      End If
    End Sub

    ''' <summary>
    ''' Remove a custom action from the current <see cref="SmartSenseCustomActionManager"/>.
    ''' </summary>
    ''' <param name="customAction">The custom action to remove.</param>
    ''' <returns>True if the custom action has been removed, else false.</returns>
    Public Function RemoveCustomAction(customAction As SmartSenseCustomAction) As Boolean
      Return m_CustomActions.Remove(customAction)
    End Function

    ''' <summary>
    ''' Try to remove a custom action from the current <see cref="SmartSenseCustomActionManager"/> based on an action Id.
    ''' If the custom action is used by an internal variable, condition or a controller resource, then the custom action will not be removed.
    ''' </summary>
    ''' <param name="actionId">The action Id of the custom action.</param>
    ''' <returns>True if the custom action has been removed, else false.</returns>
    Public Function TryRemoveCustomActionIfUnused(actionId As Integer) As Boolean
      Dim customAction = GetCustomAction(actionId)

      If customAction Is Nothing Then
        Return False
      End If

      Return TryRemoveCustomActionIfUnused(customAction)
    End Function

    ''' <summary>
    ''' Try to remove a custom action from the current <see cref="SmartSenseCustomActionManager"/> based on the custom action itself.
    ''' If the custom action is used by an internal variable, condition or a controller resource, then the custom action will not be removed.
    ''' </summary>
    ''' <param name="customAction">The custom action to remove.</param>
    ''' <returns>True if the custom action has been removed, else false.</returns>
    Public Function TryRemoveCustomActionIfUnused(customAction As SmartSenseCustomAction) As Boolean

      ' Any user at all blocks removal. In that case nothing changes and False is returned.
      If customAction.Users.Count > 0 Then
        Return False
      End If

      Return RemoveCustomAction(customAction)
    End Function

    ''' <summary>
    ''' Verifies if a custom action exists in the <see cref="SmartSenseCustomActionManager"/> based on its action id.
    ''' </summary>
    ''' <param name="actionId">The action id of the custom action.</param>
    ''' <returns>True if the custom action Id exists, else false.</returns>
    Public Function CustomActionExists(actionId As Integer) As Boolean
      Return GetCustomAction(actionId) IsNot Nothing
    End Function

    ''' <summary>
    ''' Acquire an action using its action id.
    ''' The action Id to acquire must not be used by another <see cref="ISmartSenseCustomActionUser"/>.
    ''' </summary>
    ''' <param name="actionId">The action id of the action to acquire.</param>
    ''' <param name="user">The user using the custom action.</param>
    ''' <returns>True if the <see cref="ISmartSenseCustomActionUser"/> has successfully used the <see cref="SmartSenseCustomAction"/>, else false.</returns>
    Public Function AcquireCustomAction(actionId As Integer, user As ISmartSenseCustomActionUser) As Boolean
      Dim customAction = GetCustomAction(actionId)

      ' Returns False when the id is unknown or this same user already holds the action. Distinct
      ' users may share one action.
      If customAction IsNot Nothing AndAlso (Not customAction.Users.Contains(user)) Then
        customAction.Users.Add(user)
      Else
        Return False
      End If

      Return True
    End Function

    ''' <summary>
    ''' Release a custom action by its actionId and remove all users from the <see cref="SmartSenseCustomAction"/>.
    ''' </summary>
    ''' <param name="actionId">The action id of the action to release.</param>
    Public Sub ReleaseCustomAction(actionId As Integer)
      Dim customAction = GetCustomAction(actionId)
      If customAction IsNot Nothing Then
        'Remove every users from the custom action
        For i = customAction.Users.Count - 1 To 0 Step -1
          customAction.Users.Remove(customAction.Users(i))
        Next
      End If
    End Sub

    ''' <summary>
    ''' Release a custom action by its actionId and the <see cref="ISmartSenseCustomActionUser"/> using it.
    ''' </summary>
    ''' <param name="actionId">The action id of the action to release.</param>
    ''' <param name="user">The user to release from the custom action.</param>
    Public Sub ReleaseCustomAction(actionId As Integer, user As ISmartSenseCustomActionUser)
      Dim customAction = GetCustomAction(actionId)

      If customAction IsNot Nothing Then
        'Remove the user from the custom action
        customAction.Users.Remove(user)
      End If
    End Sub

    ''' <summary>
    ''' Allow to add a new <see cref="ISmartSenseCustomActionUser"/> to the <see cref="SmartSenseCustomAction"/>.
    ''' </summary>
    ''' <param name="e">The event's data.</param>
    Public Sub NotifyCustomActionUserAdded(e As SmartSenseCustomActionUserAddedEventArgs)

      'Notify other objects that we've added a custom action user
      OnCustomActionUserAdded(e)
    End Sub

    ''' <summary>
    ''' Invoked when the <see cref="SmartSenseCustomAction"/> user has been added to a custom action.
    ''' </summary>
    ''' <param name="e">The event's data.</param>
    Private Sub OnCustomActionUserAdded(e As SmartSenseCustomActionUserAddedEventArgs)
      RaiseEvent CustomActionUserAdded(Me, e)
    End Sub

    ''' <summary>
    ''' Allow to remove an existing <see cref="ISmartSenseCustomActionUser"/> from the <see cref="SmartSenseCustomAction"/>.
    ''' </summary>
    ''' <param name="e">The event's data.</param>
    Public Sub NotifyCustomActionUserRemoved(e As SmartSenseCustomActionUserRemovedEventArgs)

      'Notify other objects that we've removed a Custom Action user
      OnCustomActionUserRemoved(e)
    End Sub

    ''' <summary>
    ''' Invoked when the <see cref="SmartSenseCustomAction"/> user has been removed from a custom action.
    ''' </summary>
    ''' <param name="e">The event's data.</param>
    Private Sub OnCustomActionUserRemoved(e As SmartSenseCustomActionUserRemovedEventArgs)
      RaiseEvent CustomActionUserRemoved(Me, e)
    End Sub

    ''' <summary>
    ''' Create a custom action.
    ''' </summary>
    ''' <param name="actionName">The name of the custom action.</param>
    ''' <returns>A custom action object.</returns>
    Public Function CreateCustomAction(actionName As String) As SmartSenseCustomAction
      'Get the next available custom action Id
      Dim actionId = GetNextAvailableActionId()
      Return CreateCustomAction(actionId, actionName)
    End Function

    ''' <summary>
    ''' Create a custom action.
    ''' </summary>
    ''' <param name="actionId">The action id of the custom action.</param>
    ''' <param name="actionName">The name of the custom action.</param>
    ''' <returns>A custom action object.</returns>
    Public Function CreateCustomAction(actionId As Integer, actionName As String) As SmartSenseCustomAction
      Dim customAction = GetCustomAction(actionId)
      If customAction IsNot Nothing Then Return customAction

      ' The name is used as given. It is not passed through GetUniqueCustomActionName here.
      Dim newCustomAction = New SmartSenseCustomAction(actionId, actionName)
      AddCustomAction(newCustomAction)

      Return newCustomAction
    End Function

    ''' <summary>
    ''' Validates that the custom action's action Id is in the range [0..255].
    ''' </summary>
    ''' <param name="customAction">The custom action to validate.</param>
    Private Sub ValidateCustomActionIdRange(customAction As SmartSenseCustomAction)
      ' Both bounds are inclusive: 0 and 255 pass, while -1 and 256 throw.
      If customAction.ActionId < MinimumActionId OrElse customAction.ActionId > MaximumActionId Then
        Throw New IndexOutOfRangeException(String.Format("Action id of {0} is out of range.", customAction.ActionId))
      End If
    End Sub

#End Region

#Region " ICancellableObject "

    ''' <summary>
    ''' Commits the data.
    ''' </summary>
    Public Sub Save() Implements ICancellableState.Save

      ' Taking the baseline again after the commit makes HasChanged False until the next edit.
      If CustomActions IsNot Nothing Then
        'Save the required custom actions
        CustomActions.Save()

        'Notify all our custom actions to backup their old value
        BackupCustomActions()
      End If
    End Sub

    ''' <summary>
    ''' Rollbacks the data.
    ''' </summary>
    Public Sub Cancel() Implements ICancellableState.Cancel

      ' The baseline is taken again after the rollback, so it matches the restored list.
      If CustomActions IsNot Nothing Then
        'Rollback every state of our custom actions
        CustomActions.Cancel()

        'Notify all our custom actions to backup their old value
        BackupCustomActions()
      End If
    End Sub

    ''' <summary>
    ''' Check if the data have been saved.
    ''' </summary>
    ''' <returns>
    ''' True if the data have changed and not saved, else false.
    ''' </returns>
    Public Function HasChanged() As Boolean Implements ICancellableState.HasChanged

      'Check if we have saved the data
      If CustomActions Is Nothing Then
        ' With no collection there is nothing to save, so this reports no change.
        Return False
      ElseIf CustomActions.HasChanged Then
        Return True
      End If

      ' This catches actions that were added, removed or replaced since the baseline, which
      ' per-item state may not reveal.
      Return Not CollectionTools.ListsEqual(m_OldValueItems, CustomActions)
    End Function

    ''' <summary>
    ''' Notify all the custom actions to backup their old value.
    ''' </summary>
    Private Sub BackupCustomActions()
      ' This makes a new list of the same action references. The actions themselves are not
      ' copied.
      m_OldValueItems = New List(Of SmartSenseCustomAction)()
      For Each customAction In CustomActions
        m_OldValueItems.Add(customAction)
      Next
    End Sub

#End Region

  End Class

End Namespace
