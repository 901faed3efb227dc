' Models one custom action for the configuration. It has an id, a unique name, a `ValueHolder`
' tied to a value in a shared value manager, and a list of users whose changes are passed on to
' the owning manager. `SetCustomActionManager` attaches the manager. Setup then runs once that
' manager has a device platform: it takes ownership, which fetches the value manager from the
' manager's common resource, turns on reference management for `ActionValue`, creates a value
' named after the action and saves. Renames are kept unique across custom actions and values, with
' a `ManualChange` guard so the handler does not react to its own edits. A configuration CRC is
' computed from an XML write of the object, done inside a monitored scope.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense.Compilation
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Properties
Imports Braretix.Shared
Imports Braretix.Shared.Collections
Imports Braretix.Shared.ComponentModel
Imports Braretix.Shared.DataSerialization
Imports Braretix.Shared.Encryption
Imports Braretix.Shared.Linq
Imports Braretix.Shared.ObjectReference
Imports Braretix.Shared.ObjectWrite
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Runtime
Imports System.Runtime.Remoting.Messaging
Imports Braretix.Shared.Serialization
Imports Braretix.Shared.Tools

Namespace Configuration.IP.SmartSense

	<Serializable>
	<Braretix.Shared.Properties.XmlElementName("CustomAction")>
	<DisplayName("")>
	<ObjectXmlWriter(GetType(SmartSenseCustomActionXmlWriter))>
	Public Class SmartSenseCustomAction

		Inherits SmartSenseComponentEntity
		Implements ISmartSenseValueHolderContainer
		Implements ISmartSenseConfigurationCrcDataProvider

#Region "Constants"

		''' <summary>
		''' Used as the `DefaultValue` of `Name`, as the default of the `ActionValue` holder, and as
		''' the base for unique default names built in `GetDefaultNameToDisplay`.
		''' </summary>
		Public Const DefaultCustomActionName As String = "Custom Action"


		Public Const CustomActionInactiveStatus As Integer = 0
		Public Const CustomActionActiveStatus As Integer = 1

#End Region

#Region "Properties"

#Region "Configuration Properties"

		''' <summary>
		''' Set in `TakeOwnership` and cleared in `ReleaseOwnership`. While it is set, its
		''' `ValueUserAdded` and `ValueUserRemoved` events reach the handlers at the end of this
		''' class. It is not serialized, so after deserialization it stays Nothing until setup runs
		''' again.
		''' </summary>
		<NonSerialized>
		Private WithEvents m_ValueManager As SmartSenseValueManager


		Public ReadOnly Property ValueManager As SmartSenseValueManager
			Get
				Return m_ValueManager
			End Get
		End Property

		<Category("General")>
		<DefaultValue(DefaultCustomActionName)>
		<MaxLength(25)>
		<Cancellable(False)>
		Public Overrides ReadOnly Property Name As GenericProperty(Of String)
			Get
				Return MyBase.Name
			End Get
		End Property

		<Browsable(False)>
		<Category("Configuration")>
		<DisplayName("Value")>
		<MergeInParent(True)>
		Public ReadOnly Property ActionValue As GenericProperty(Of SmartSenseEntityValueHolder)
			Get
				' The cast relies on `InitializeProperties` having registered a property of this
				' type under this exact name.
				Return CType(Properties(NameOf(ActionValue)), GenericProperty(Of SmartSenseEntityValueHolder))
			End Get
		End Property

		''' <summary>
		''' Serialized under the `ActionId` element and changed after construction only through
		''' `ChangeActionId`.
		''' </summary>
		<Braretix.Shared.Serialization.XmlElementName("ActionId")>
		Private m_ActionId As Integer
		Public ReadOnly Property ActionId As Integer
			Get
				Return m_ActionId
			End Get
		End Property

		''' <summary>
		''' Built in both constructors and not serialized. Its `Inserted` and `Removed` events are
		''' handled near the end of this class.
		''' </summary>
		<NonSerialized>
		Private WithEvents m_Users As SmartSenseCustomActionUserCollection


		Public ReadOnly Property Users As SmartSenseCustomActionUserCollection
			Get
				Return m_Users
			End Get
		End Property

#End Region

#Region "Non Configuration Properties"

		<NonSerialized>
		Private m_CustomActionManager As SmartSenseCustomActionManager


		Public ReadOnly Property CustomActionManager As SmartSenseCustomActionManager
			Get
				Return m_CustomActionManager
			End Get
		End Property

		''' <summary>
		''' True while `OnPropertyChanged` runs a change handler, so property edits made by the
		''' handler itself, such as the rename in `OnNameChanged`, are not handled a second time.
		''' </summary>
		<NonSerialized>
		Private m_ManualChange As Boolean


		Private Property ManualChange As Boolean
			Get
				Return m_ManualChange
			End Get
			Set(ByVal value As Boolean)
				m_ManualChange = value
			End Set
		End Property

		''' <summary>
		''' Cleared in `SetCustomActionManager` when ownership is released, so that setup can run
		''' again for the next manager.
		''' </summary>
		<NonSerialized>
		Private m_Initialized As Boolean

		''' <summary>
		''' Entered by `GetConfigurationCrcData` for the length of its XML write.
		''' `IsComputingConfigurationCrcData` reads its state.
		''' </summary>
		<NonSerialized>
		Private m_ConfigurationDataXmlWrittingMonitor As ConcurrentExecutionScopeMonitor


		Private ReadOnly Property ConfigurationDataXmlWrittingMonitor As ConcurrentExecutionScopeMonitor
			Get
				Return m_ConfigurationDataXmlWrittingMonitor
			End Get
		End Property

		Public ReadOnly Property IsComputingConfigurationCrcData As Boolean Implements ISmartSenseConfigurationCrcDataProvider.IsComputingConfigurationCrcData
			Get
				Return ConfigurationDataXmlWrittingMonitor.CurrentlyWithinScope
			End Get
		End Property

#End Region

#End Region

#Region "Events"

		Public Event UserAdded(ByVal sender As Object, ByVal e As SmartSenseCustomActionUserAddedEventArgs)
		Public Event UserRemoved(ByVal sender As Object, ByVal e As SmartSenseCustomActionUserRemovedEventArgs)

#End Region

#Region "Initialization"

		''' <summary>
		''' Gives action id 0 and passes an empty name to the base constructor.
		''' </summary>
		Public Sub New()
			Me.New(0, String.Empty)
		End Sub

		Public Sub New(ByVal actionId As Integer)
			Me.New(actionId, String.Empty)
		End Sub

		Public Sub New(ByVal actionId As Integer,
					   ByVal name As String)

			MyBase.New(name)

			m_ActionId = actionId
			m_Users = New SmartSenseCustomActionUserCollection(Me)
			m_ConfigurationDataXmlWrittingMonitor = New ConcurrentExecutionScopeMonitor()

		End Sub

		''' <summary>
		''' Rebuilds the users collection and the monitor, which are not serialized. The manager,
		''' the value manager and `m_Initialized` keep their default values until a manager is
		''' attached.
		''' </summary>
		Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo,
						  ByVal context As System.Runtime.Serialization.StreamingContext)

			MyBase.New(info, context)
			m_Users = New SmartSenseCustomActionUserCollection(Me)
			m_ConfigurationDataXmlWrittingMonitor = New ConcurrentExecutionScopeMonitor()

		End Sub

		''' <summary>
		''' A platform change retries setup. This does nothing once setup has run for the current
		''' manager, or while there is no manager or platform.
		''' </summary>
		Public Overridable Sub ChangeDevicePlatform(ByVal newPlatform As Platform)
			SetupCustomAction()
		End Sub

		Public Sub SetupCustomAction()

			' Setup runs once per owning manager, and only after a manager with a device platform
			' is attached. The flag is set first so a re-entrant call does not repeat setup.
			If Not m_Initialized AndAlso CustomActionManager?.DevicePlatform IsNot Nothing Then

				m_Initialized = True

				InternalSetupCustomAction()

			End If
		End Sub

		''' <summary>
		''' Order matters here. `TakeOwnership` must set `ValueManager` before `AssignActionValue`,
		''' because creating the auto value calls `SynchronizeCustomActionValueName`, which queries
		''' `ValueManager` directly. `Save` then commits the result.
		''' </summary>
		Protected Overridable Sub InternalSetupCustomAction()

			TakeOwnership()

			AssignActionValue()

			Save()

		End Sub

		''' <summary>
		''' If ownership management is off, `m_Initialized` stays True, so setup will not rerun for
		''' a new manager. Calling again with the same manager skips the change block. With
		''' `setupCustomAction` True, the call then only retries setup, which returns at once if
		''' setup is already done.
		''' </summary>
		Public Sub SetCustomActionManager(ByVal manager As SmartSenseCustomActionManager,
										  ByVal setupCustomAction As Boolean)

			Dim oldValue As SmartSenseCustomActionManager = m_CustomActionManager
			If oldValue IsNot manager Then

				If oldValue IsNot Nothing AndAlso OwnershipManagementEnabled Then
					ReleaseOwnership()
					m_Initialized = False
				End If

				m_CustomActionManager = manager

				OnCustomActionManagerChanged(oldValue, manager)

			End If

			If setupCustomAction Then
				Me.SetupCustomAction()
			End If

		End Sub

		Protected Overridable Sub OnCustomActionManagerChanged(ByVal oldManager As SmartSenseCustomActionManager,
															   ByVal newManager As SmartSenseCustomActionManager)
			' Nothing to do by default.
		End Sub

		Protected Overrides Sub TakeOwnership()

			MyBase.TakeOwnership()

			' Becomes Nothing when there is no manager or common resource. `OnNameChanged` then
			' skips value synchronisation.
			m_ValueManager = CustomActionManager?.CommonResource?.ValueManager

		End Sub

		Protected Overrides Sub ReleaseOwnership()

			MyBase.ReleaseOwnership()

			' Clearing the `WithEvents` field also unhooks the value manager's event handlers from
			' this object.
			m_ValueManager = Nothing

		End Sub

		Protected Overrides Sub InitializeProperties()
			MyBase.InitializeProperties()

			' `ActionValue` starts as an enumeration holder in the `CustomAction` category.
			' Reference management is turned off straight after, so the holder is not bound to a
			' value and is not validated until `AssignActionValue` turns it on during setup.
			AddProperty(
				New GenericProperty(Of SmartSenseEntityValueHolder)(Me, NameOf(ActionValue),
																	New SmartSenseEntityValueHolder(DefaultCustomActionName, SmartSenseValueType.Enumeration,
																									SmartSenseCategory.CustomAction, True,
																									"CustomActionValueTemplate"))
			)

			ActionValue.Value.ReferenceManagementEnabledProperty.Value = False

			Name.KeepDefaultOnClone = True

			Save()

		End Sub

		Public Overrides Sub ValidateProperties()

			' The configuration is compiled before validation, but not when a compilation is
			' already in progress. This stops validation that runs from inside the compiler from
			' starting another compile.
			Dim configCompilationManager As SmartSenseConfigurationCompilationManager = CustomActionManager?.CommonResource?.ConfigurationCompilationManager
			If configCompilationManager IsNot Nothing AndAlso Not SmartSenseConfigurationCompiler.CurrentlyWithinCompilationScope Then
				configCompilationManager.CompileConfigurationIfNeeded()
			End If

			MyBase.ValidateProperties()
		End Sub

		Public Overrides Sub ValidateProperty(ByVal prop As ObjectProperty)

			' Values that are not reference holders always go to base validation. A reference
			' holder is validated only when validators are enabled and its reference management is
			' on. For example, `ActionValue` before setup is skipped.
			Dim isReference As Boolean = TypeOf prop?.Value Is ISmartSenseReferenceHolder
			If Not isReference OrElse (PropertyValidatorsEnabled AndAlso CType(prop.Value, ISmartSenseReferenceHolder).ReferenceManagementEnabledProperty.Value) Then
				MyBase.ValidateProperty(prop)
			End If

		End Sub

		''' <summary>
		''' Does nothing when the id is unchanged. Otherwise it stores the new id and then passes
		''' both ids to the hook.
		''' </summary>
		Public Sub ChangeActionId(ByVal newActionId As Integer)

			Dim oldActionId As Integer = m_ActionId
			If m_ActionId <> newActionId Then

				m_ActionId = newActionId

				OnActionIdChanged(oldActionId, newActionId)
			End If

		End Sub

		Protected Overridable Sub OnActionIdChanged(ByVal oldActionId As Integer,
													ByVal newActionId As Integer)
			' Nothing to do
		End Sub

		Public Overrides Function GetCommonResource() As SmartSenseCommonResource

			Return CustomActionManager?.CommonResource

		End Function

#End Region

#Region "Types"

		''' <summary>
		''' A change is ignored if it comes from a handler of this class, if the old and new values
		''' are equal, or if it arrives while deserializing.
		''' </summary>
		Private Function ShouldHandleChange(ByVal e As PropertyValueChangedEventArgs) As Boolean
			If ManualChange Then
				Return False
			End If

			' The shared `Object.Equals` is used, so a Nothing on either side is handled without a
			' null check.
			If Equals(e.RootEvent.OldValue, e.RootEvent.NewValue) Then
				Return False
			End If

			' Do not notify during deserialization.
			If InDeserializationProcess Then
				Return False
			End If

			Return True
		End Function

		Protected Overrides Sub OnPropertyChanged(ByVal e As PropertyValueChangedEventArgs)
			' This runs before `ShouldHandleChange`, so display names are copied for every changed
			' value holder, even during deserialization or handler-made changes.
			If TypeOf e.RootEvent.NewValue Is SmartSenseEntityValueHolder AndAlso e.RootEvent.ValueChanged Then
				UpdateValueHolderDisplayNameFromOwningProperty(CType(e.RootEvent.NewValue, SmartSenseEntityValueHolder), e.RootEvent.Property)
			End If

			If ShouldHandleChange(e) Then
				ManualChange = True
				Try
					Select Case True
						' `Select Case True` takes the first branch whose condition is True. Only
						' a change to `Name` has a handler.
						Case e.Property Is Me.Name
							OnNameChanged(e)
					End Select
				Finally
					ManualChange = False
				End Try
			End If

			MyBase.OnPropertyChanged(e)
		End Sub

		Private Sub OnNameChanged(ByVal e As PropertyValueChangedEventArgs)
			' An empty name is replaced with a unique default. The change this assignment raises
			' is ignored because `ManualChange` is set.
			If String.IsNullOrEmpty(CStr(e.NewValue)) Then
				Me.Name.Value = GetDefaultNameToDisplay()
			End If

			' Looks up the value that `ActionValue` currently references. Before setup
			' `ValueManager` is Nothing, so nothing is synchronised.
			Dim currentActionValue As SmartSenseValue = ValueManager?.GetValue(Me.ActionValue.Value.ReferenceIndexProperty.Value)

			If currentActionValue IsNot Nothing Then
				SynchronizeCustomActionValueName(currentActionValue, Me.Name.Value)
			End If
		End Sub

		Private Sub UpdateValueHolderDisplayNameFromOwningProperty(ByVal valueHolder As SmartSenseEntityValueHolder,
																   ByVal owningProp As ObjectProperty)
			' For `ActionValue` this copies its `Value` display name onto the holder's reference
			' index property.
			Dim displayNameAttr As DisplayNameAttribute = owningProp.GetAttribute(Of DisplayNameAttribute)()
			If displayNameAttr IsNot Nothing Then
				valueHolder.ReferenceIndexProperty.AddAttribute(New DisplayNameAttribute(displayNameAttr.DisplayName))
			End If
		End Sub

		Protected Overridable Function GetDefaultName() As String

			Return DefaultCustomActionName

		End Function

		''' <summary>
		''' Without a manager the plain default is returned. With one, the manager turns the default
		''' into a name it reports as unique.
		''' </summary>
		Protected Overridable Function GetDefaultNameToDisplay() As String
			If CustomActionManager Is Nothing Then
				Return GetDefaultName()
			Else
				Return CustomActionManager.GetUniqueCustomActionName(GetDefaultName())
			End If
		End Function

		''' <summary>
		''' Creates the value through the holder, then names it uniquely, which may rename this
		''' action too. It saves the value, and only then stores the value's index in the holder and
		''' saves the holder.
		''' </summary>
		Protected Sub CreateAutoValue(ByVal valueName As String,
									  ByVal valueHolder As SmartSenseValueHolder)

			Dim value As SmartSenseValue = valueHolder.CreateValue()

			SynchronizeCustomActionValueName(value, valueName)

			value.Save()
			valueHolder.ReferenceIndexProperty.Value = value.Index
			valueHolder.Save()
		End Sub

		Protected Function TryRemoveAutoValue(ByVal valueIndex As Integer,
											  ByVal valueHolder As SmartSenseValueHolder) As Boolean

			' Returns the value manager's result for the given index.
			Return ValueManager.TryRemoveAutoValueIfUnused(valueIndex)

		End Function

		Private Sub AssignActionValue()
			Dim valueManagementIsEnabled As Boolean = ActionValue.Value.ReferenceManagementEnabledProperty.Value
			ActionValue.Value.ReferenceManagementEnabledProperty.Value = True

			' A value is auto-created only when this call switched reference management from off
			' to on and the holder references nothing (index -1). For example, the first setup
			' after `InitializeProperties` goes from False to True with index -1 and creates one.
			' A later setup finds management already on and creates none.
			If valueManagementIsEnabled <> ActionValue.Value.ReferenceManagementEnabledProperty.Value AndAlso ActionValue.Value.ReferenceIndexProperty.Value = -1 Then
				CreateAutoValue(Name.Value, ActionValue.Value)
			End If
		End Sub

		Private Function GetValueHolderProperties() As List(Of ObjectProperty)

			Return ObjectPropertyContainerHelper.GetContainerPropertiesOfValueType(Me, GetType(SmartSenseEntityValueHolder), True)

		End Function

		''' <summary>
		''' Tries `baseName`, then `baseName 1`, `baseName 2` and so on, until no other custom
		''' action and no other value uses the name. For example, with base "Pump", another action
		''' named "Pump" and a value named "Pump 1" give "Pump 2". Both the manager and the value
		''' manager must be set.
		''' </summary>
		Private Sub SynchronizeCustomActionValueName(ByVal value As SmartSenseValue,
													 ByVal baseName As String)

			Dim uniqueName As String = baseName
			Dim customAction As SmartSenseCustomAction = CustomActionManager.GetCustomAction(uniqueName)
			Dim existingValue As SmartSenseValue = ValueManager.GetValue(uniqueName)
			Dim customActionNameTaken As Boolean = customAction IsNot Nothing AndAlso customAction IsNot Me
			Dim valueNameTaken As Boolean = existingValue IsNot Nothing AndAlso existingValue IsNot value

			Dim index As Integer = 0

			While customActionNameTaken OrElse valueNameTaken

				index += 1
				uniqueName = String.Format("{0} {1}", baseName, index)
				customAction = CustomActionManager.GetCustomAction(uniqueName)
				existingValue = ValueManager.GetValue(uniqueName)

				customActionNameTaken = customAction IsNot Nothing AndAlso customAction IsNot Me
				valueNameTaken = existingValue IsNot Nothing AndAlso existingValue IsNot value

			End While

			value.Name.Value = uniqueName
			' When this runs outside a handler, for example from `CreateAutoValue`, a changed name
			' goes through `OnPropertyChanged` like any other edit.
			Me.Name.Value = uniqueName

		End Sub

		Public Overrides Function ToString() As String

			Return Name.Value
		End Function

		Private Sub m_Users_OnInserted(ByVal sender As Object,
									   ByVal e As PowerListEventArgs(Of ISmartSenseCustomActionUser)) Handles m_Users.Inserted
			' After an insert, a count of 1 marks the first user. After a removal, a count of 0
			' marks that the last user is gone.
			OnUserAdded(New SmartSenseCustomActionUserAddedEventArgs(Me, e.Element, m_Users.Count = 1))
		End Sub

		Private Sub m_Users_OnRemoved(ByVal sender As Object,
									  ByVal e As PowerListEventArgs(Of ISmartSenseCustomActionUser)) Handles m_Users.Removed
			OnUserRemoved(New SmartSenseCustomActionUserRemovedEventArgs(Me, e.Element, m_Users.Count = 0))
		End Sub

		Protected Overridable Sub OnUserAdded(ByVal e As SmartSenseCustomActionUserAddedEventArgs)

			' Local subscribers are notified before the manager.
			RaiseEvent UserAdded(Me, e)

			If CustomActionManager IsNot Nothing Then
				CustomActionManager.NotifyCustomActionUserAdded(e)
			End If

		End Sub

		Protected Overridable Sub OnUserRemoved(ByVal e As SmartSenseCustomActionUserRemovedEventArgs)

			RaiseEvent UserRemoved(Me, e)

			If CustomActionManager IsNot Nothing Then
				CustomActionManager.NotifyCustomActionUserRemoved(e)
			End If

		End Sub

		Protected Overridable Sub OnValueUserAdded(ByVal sender As Object,
												   ByVal e As SmartSenseValueUserAddedEventArgs) Handles m_ValueManager.ValueUserAdded
			' Nothing to do
		End Sub

		Protected Overridable Sub OnValueUserRemoved(ByVal sender As Object,
													 ByVal e As SmartSenseValueUserRemovedEventArgs) Handles m_ValueManager.ValueUserRemoved
			Dim actionValueHolder As SmartSenseEntityValueHolder = TryCast(e.User, SmartSenseEntityValueHolder)

			' Reacts only when the removed user is this action's own `ActionValue` holder and that
			' holder still references the removed value. It then asks for that value to be
			' removed.
			If actionValueHolder IsNot Nothing AndAlso actionValueHolder Is Me.ActionValue.Value AndAlso actionValueHolder.ReferenceIndexProperty.Value = e.Value.Index Then
				TryRemoveAutoValue(e.Value.Index, actionValueHolder)
			End If
		End Sub

		''' <summary>
		''' Direct holders come from this object's property containers. Indirect holders are empty
		''' unless a subclass overrides `GetIndirectValueHolders`.
		''' </summary>
		Public Function GetValueHolders(ByVal includeIndirect As Boolean) As List(Of SmartSenseValueHolder) Implements ISmartSenseValueHolderContainer.GetValueHolders
			Dim valueHolders As List(Of SmartSenseValueHolder) = GetDirectValueHolders()

			If includeIndirect Then
				valueHolders.AddRange(GetIndirectValueHolders())
			End If

			Return valueHolders
		End Function

		Protected Overridable Function GetDirectValueHolders() As List(Of SmartSenseValueHolder)
			Return ObjectPropertyContainerHelper.GetContainersOfType(Of SmartSenseValueHolder)(Me, True).ToList()
		End Function

		Protected Overridable Function GetIndirectValueHolders() As List(Of SmartSenseValueHolder)
			Return New List(Of SmartSenseValueHolder)
		End Function

		Public Function GetConfigurationCrcData() As String Implements ISmartSenseConfigurationCrcDataProvider.GetConfigurationCrcData
			' The `Using` block leaves the monitor scope even if the XML write throws, so
			' `IsComputingConfigurationCrcData` goes back to False.
			Using New ConcurrentExecutionScope(ConfigurationDataXmlWrittingMonitor)
				Dim document As New System.Xml.XmlDocument()
				ObjectXmlHelper.WriteToXmlNode(Me, document)

				Return document.InnerXml
			End Using
		End Function

		Public Function ComputeConfigurationCrc() As UInteger
			' The CRC input is the UTF-8 bytes of the XML text. The 32-bit hash bytes are then
			' converted to an unsigned integer by `BinaryConverter`.
			Dim binaryData As Byte() = System.Text.Encoding.UTF8.GetBytes(
				GetConfigurationCrcData()
			)

			Dim crc32 As New CRC32()
			Dim hash As Byte() = crc32.ComputeHash(binaryData)

			Return BinaryConverter.ToUInt32(hash)
		End Function

#End Region

	End Class

End Namespace
