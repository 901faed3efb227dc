' Manages the lights part of a SmartSense group definition: a global light mode, an auto-mode
' flag, two global light value holders and a collection of light groups bounded by MinLightGroups
' and MaxLightGroups. Properties are registered by key in InitializeProperties and read back
' through typed accessors that look up the same keys. InternalSetupGroupDefinition tops the
' collection up to its minimum, hooks collection and value-holder events, and assigns auto values
' to the groups and system values to the global holders. OnPropertyChanged pushes global mode and
' auto-mode changes down to the groups, with m_ManualChange suppressing the notifications those
' pushes raise. Cancel takes value-holder snapshots before and after the base rollback and creates
' or removes auto values to match the restored state.
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools
Imports Braretix.Shared.ObjectWrite.Xml
Imports System.ComponentModel
Imports System.Runtime.Serialization

Namespace Configuration.IP.SmartSense

    ''' <summary>
    ''' The attributes give the XML element name, the display name and the writer type that
    ''' serialize this definition to XML.
    ''' </summary>
    <Serializable, XmlElementName("LightGroupDefinition"), DisplayName("Lights"), ObjectXmlWriter(GetType(SmartSenseLightGroupDefinitionXmlWriter))>
    Public Class SmartSenseLightGroupDefinition
        Inherits SmartSenseGroupDefinition

        Public Const DefaultLightGroupDefinitionName As String = "Lights"

        ''' <summary>
        ''' Lower and upper bounds on the group count; the ManageableCollection attribute on
        ''' LightGroups uses both, and InternalSetupGroupDefinition uses the lower one to top up the
        ''' collection.
        ''' </summary>
        Private Const MinLightGroups As Integer = 1
        Private Const MaxLightGroups As Integer = 8

        ''' <summary>
        ''' True while this class is applying changes itself, so that ShouldHandleChange ignores the
        ''' notifications those changes raise; being NonSerialized, it starts as False after
        ''' deserialization.
        ''' </summary>
        <NonSerialized()> Private m_ManualChange As Boolean
        ''' <summary>
        ''' True only for the duration of Cancel, so that OnValueUserRemoved does not remove auto
        ''' values while the base rollback swaps values; Cancel reconciles those values itself
        ''' afterward.
        ''' </summary>
        <NonSerialized()> Private m_Cancelling As Boolean

        ''' <summary>
        ''' Overridden only to attach metadata (default "Lights", not cancellable, written as an XML
        ''' attribute); the base property is returned unchanged.
        ''' </summary>
        <Category("General"), DefaultValue(DefaultLightGroupDefinitionName), Cancellable(False)>
        <XmlRepresentation(XmlRepresentation.Attribute), BindableProperty(False)>
        Public Overrides ReadOnly Property Name As GenericProperty(Of String)
            Get
                Return MyBase.Name
            End Get
        End Property

        <Category("Lights"), DisplayName("Support auto mode"), DefaultValue(True)>
        <BindableProperty(False)>
        Public ReadOnly Property SupportAutoMode As GenericProperty(Of Boolean)
            Get
                ' The key must match the one passed to AddProperty in InitializeProperties,
                ' because the cast expects exactly that property type.
                Return CType(Properties("SupportAutoMode"), GenericProperty(Of Boolean))
            End Get
        End Property

        ''' <summary>
        ''' The enum provider named here is OnQueryLightMode, which supplies the three selectable
        ''' modes.
        ''' </summary>
        <Category("Lights"), DisplayName("Mode"), DefaultValue(SmartSenseLightMode.Dimming)>
        <CustomEnumProvider("OnQueryLightMode", False, True)>
        <BindableProperty(False)>
        Public ReadOnly Property LightMode As GenericProperty(Of SmartSenseLightMode)
            Get
                Return CType(Properties("LightMode"), GenericProperty(Of SmartSenseLightMode))
            End Get
        End Property

        ''' <summary>
        ''' Hidden from browsing and merged into the parent; the holder is created in
        ''' InitializeProperties and bound to a system value in AssignGlobalLightValue.
        ''' </summary>
        <Category("Lights"), DisplayName("Global light")>
        <MergeInParent(True), Browsable(False)>
        Public ReadOnly Property GlobalLightValue As GenericProperty(Of SmartSenseEntityValueHolder)
            Get
                Return CType(Properties("GlobalLightValue"), GenericProperty(Of SmartSenseEntityValueHolder))
            End Get
        End Property

        <Category("Lights"), DisplayName("Global light feedback")>
        <MergeInParent(True), Browsable(False)>
        Public ReadOnly Property GlobalLightFeedbackValue As GenericProperty(Of SmartSenseEntityValueHolder)
            Get
                Return CType(Properties("GlobalLightFeedbackValue"), GenericProperty(Of SmartSenseEntityValueHolder))
            End Get
        End Property

        <Category("Lights"), DisplayName("Groups")>
        <ManageableCollection(True, AddContentMethodName:="AddLightGroupToCollection", MinCount:=MinLightGroups, MaxCount:=MaxLightGroups)>
        <CollectionValidationMode(CollectionValidationMode.BeforeAdd)>
        <BindableProperty(False)>
        Public ReadOnly Property LightGroups As GenericProperty(Of SmartSenseEntityOwnableObjectPropertyContainerCollection(Of SmartSenseLightGroup))
            Get
                Return CType(Properties("LightGroups"), GenericProperty(Of SmartSenseEntityOwnableObjectPropertyContainerCollection(Of SmartSenseLightGroup)))
            End Get
        End Property

        Public Sub New(index As Integer)
            MyBase.New(index)
        End Sub

        ''' <summary>
        ''' Serialization constructor, passed straight to the base class.
        ''' </summary>
        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            AddProperty(New GenericProperty(Of Boolean)(Me, "SupportAutoMode"))
            AddProperty(New GenericProperty(Of SmartSenseLightMode)(Me, "LightMode"))

            ' Each global holder is created as a numeric light holder that carries a template
            ' name; its value index is filled in during setup.
            AddProperty(New GenericProperty(Of SmartSenseEntityValueHolder)(Me, "GlobalLightValue", New SmartSenseEntityValueHolder("Global Light", SmartSenseValueType.Numeric, SmartSenseCategory.Light, True, "SystemGlobalLightValueTemplate")))
            AddProperty(New GenericProperty(Of SmartSenseEntityValueHolder)(Me, "GlobalLightFeedbackValue", New SmartSenseEntityValueHolder("Global Light Feedback", SmartSenseValueType.Numeric, SmartSenseCategory.Light, True, "SystemGlobalLightFeedbackValueTemplate")))

            AddProperty(New GenericProperty(Of SmartSenseEntityOwnableObjectPropertyContainerCollection(Of SmartSenseLightGroup))(Me, "LightGroups", New SmartSenseEntityOwnableObjectPropertyContainerCollection(Of SmartSenseLightGroup)))

            ' Reference management stays off for the global holders until AssignGlobalLightValue
            ' and AssignGlobalLightFeedbackValue turn it on during setup.
            GlobalLightValue.Value.ReferenceManagementEnabledProperty.Value = False
            GlobalLightFeedbackValue.Value.ReferenceManagementEnabledProperty.Value = False

            ' Group names must be distinct inside the collection;
            ' RegisterLightGroupCollectionHandlers sets the same flag on any collection that later
            ' replaces this one.
            LightGroups.Value.EnsureNamesUnique = True

            ' Saved once every property and flag above is set, so the stored state includes these
            ' defaults.
            Save()
        End Sub

        Protected Overrides Function GetDefaultName() As String
            Return DefaultLightGroupDefinitionName
        End Function

        ''' <summary>
        ''' Returns the effective mode: the global mode when it is not ByGroup, otherwise a mode
        ''' combined from the groups, with Dimming as the fallback when LightMode or the groups are
        ''' missing.
        ''' </summary>
        Public Function GetGlobalLightMode() As SmartSenseLightMode
            Dim ret = SmartSenseLightMode.ByGroup

            If Not LightMode Is Nothing Then
                If LightMode.Value = SmartSenseLightMode.ByGroup Then
                    If Not LightGroups Is Nothing AndAlso LightGroups.Value.Count > 0 Then
                        For Each group In LightGroups.Value
                            ' The first group whose mode is not ByGroup sets the result, and after
                            ' that only an OnOff-to-Dimming change is possible. For example,
                            ' groups [OnOff, Dimming] give OnOff and then Dimming; [Dimming,
                            ' OnOff] stay at Dimming; all OnOff give OnOff; all ByGroup give
                            ' ByGroup.
                            Select Case True
                                Case ret = SmartSenseLightMode.ByGroup
                                    ret = group.LightMode.Value
                                Case (ret = SmartSenseLightMode.OnOff) AndAlso (group.LightMode.Value = SmartSenseLightMode.Dimming)
                                    ' we have at least 2 different group modes
                                    ret = SmartSenseLightMode.Dimming
                            End Select
                        Next
                    Else
                        ' the default light group is always present, so this case cannot exist
                        ret = SmartSenseLightMode.Dimming
                    End If
                Else
                    ret = LightMode.Value
                End If
            Else
                ' lets assume dimming by default
                ret = SmartSenseLightMode.Dimming
            End If

            Return ret
        End Function

        ''' <summary>
        ''' Setups this group definition by creating its group(s).
        ''' </summary>
        Protected Overrides Sub InternalSetupGroupDefinition()
            ' Order matters: holders are configured, the minimum group count is ensured, handlers
            ' are hooked, values are assigned, and only then are operational attributes applied
            ' and the result saved.
            MyBase.InternalSetupGroupDefinition()

            SetupValueHolders()

            If Not LightGroups Is Nothing Then
                ' NOTE: no need to check for the first group (default group) because it cannot be removed
                For i = LightGroups.Value.Count To MinLightGroups - 1
                    AddLightGroupToCollection(LightGroups, GetType(SmartSenseLightGroup), 0)
                Next

                ' Groups added by the loop above are inserted before the Inserted handler exists,
                ' so AssignLightGroupsValues below gives them their values instead of
                ' OnLightGroupAdded.
                RegisterLightGroupCollectionHandlers(LightGroups.Value)

                AssignLightGroupsValues()
                AssignGlobalLightsValues()

                ' Applies the visible or hidden state of each group's mode according to the global
                ' mode.
                UpdateConfigurationAttributes()

                Save()
            End If
        End Sub

        ''' <summary>
        ''' Overridable hook that lets both global holders accept a static value in place of a
        ''' referenced one.
        ''' </summary>
        Protected Overridable Sub SetupValueHolders()
            GlobalLightValue.Value.CanUseStaticValue.Value = True
            GlobalLightFeedbackValue.Value.CanUseStaticValue.Value = True
        End Sub

        ''' <summary>
        ''' Skips notifications raised while this class is applying its own changes, notifications
        ''' where no value actually changed, and notifications raised during deserialization.
        ''' </summary>
        Protected Function ShouldHandleChange(e As PropertyValueChangedEventArgs) As Boolean
            Return Not m_ManualChange AndAlso
                   e.RootEvent.ValueChanged AndAlso
                   Not InDeserializationProcess
        End Function

        ''' <summary>
        ''' Attribute updates are deferred while deserializing or while an update is in progress.
        ''' </summary>
        Protected Function ShouldHandleAttributes() As Boolean
            Return Not InDeserializationProcess AndAlso
                   Not InUpdate
        End Function

        ''' <summary>
        ''' The first two blocks run for every notification, including self-made ones; the
        ''' mode-propagation block runs only when ShouldHandleChange allows it, and the base handler
        ''' runs last.
        ''' </summary>
        Protected Overrides Sub OnPropertyChanged(e As PropertyValueChangedEventArgs)
            ' handle rename of value holders
            If TypeOf e.RootEvent.NewValue Is SmartSenseEntityValueHolder AndAlso e.RootEvent.ValueChanged Then
                ' Copies the owning property's DisplayName onto the new holder's reference-index
                ' property, so the holder shows the same label as the property it sits in.
                UpdateValueHolderDisplayNameFromOwningProperty(CType(e.RootEvent.NewValue, SmartSenseEntityValueHolder), e.RootEvent.Property)
            End If

            ' register/unregister event handlers on light groups collection
            If e.RootEvent.Property Is LightGroups AndAlso e.RootEvent.ValueChanged Then
                If Not (e.OldValue Is Nothing) Then
                    UnregisterLightGroupCollectionHandlers(CType(e.OldValue, ObjectPropertyContainerCollection(Of SmartSenseLightGroup)))
                End If

                If Not (e.NewValue Is Nothing) Then
                    RegisterLightGroupCollectionHandlers(CType(e.NewValue, ObjectPropertyContainerCollection(Of SmartSenseLightGroup)))
                End If
            End If

            If ShouldHandleChange(e) Then
                ' Marked as a self-made change so that nested notifications raised by the updates
                ' below are ignored; Finally clears the flag even if an update throws.
                m_ManualChange = True
                Try
                    Select Case True

                        Case e.RootEvent.Property Is SupportAutoMode
                            UpdateConfigurationAfterSupportAutoModeChanged()

                        Case e.RootEvent.Property Is LightMode
                            UpdateConfigurationAfterLightModeChanged()

                        ' Matches changes that bubble up through LightGroups from a property
                        ' inside a group; the root event identifies which group property changed.
                        Case e.Property Is LightGroups AndAlso e.RootEvent.ValueChanged
                            UpdateConfigurationAfterLightGroupsValueChanged(e)

                    End Select
                Finally
                    m_ManualChange = False
                End Try
            End If

            MyBase.OnPropertyChanged(e)
        End Sub

        ''' <summary>
        ''' Does nothing when the owning property has no DisplayName attribute.
        ''' </summary>
        Private Sub UpdateValueHolderDisplayNameFromOwningProperty(valueHolder As SmartSenseEntityValueHolder, owningProp As ObjectProperty)
            Dim prop = owningProp.GetAttribute(Of DisplayNameAttribute)()

            If Not (prop Is Nothing) Then
                valueHolder.ReferenceIndexProperty.AddAttribute(New DisplayNameAttribute(prop.DisplayName))
            End If
        End Sub

        Private Sub UpdateConfigurationAfterSupportAutoModeChanged()
            ' Skipped while copying, so the copied values are kept as they are.
            If Not InCopy Then
                UpdateLightGroupsValuesSupportNullValue()
            End If
        End Sub

        Private Sub UpdateConfigurationAfterLightModeChanged()
            ' Pushes a concrete mode to every group; ByGroup leaves each group's own mode as it
            ' was.
            UpdateLightGroupsLightModeValues(LightMode.Value)
            If ShouldHandleAttributes() Then
                UpdateLightGroupsOperationalState()
            End If
        End Sub

        Private Sub UpdateConfigurationAfterLightGroupsValueChanged(e As PropertyValueChangedEventArgs)
            If ShouldHandleAttributes() Then
                ' Only a change to a group's own LightMode triggers reassignment of that group's
                ' values; other group properties are ignored.
                Dim group = TryCast(e.RootEvent.Property.Owner, SmartSenseLightGroup)

                If Not (group Is Nothing) AndAlso e.RootEvent.Property Is group.LightMode Then
                    AssignLightGroupLightValue(group)
                    AssignLightGroupLightFeedbackValue(group)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Applies SupportAutoMode to each group's light value, but only for holders with reference
        ''' management on whose numeric value is configurable by the user; feedback values are not
        ''' touched.
        ''' </summary>
        Private Sub UpdateLightGroupsValuesSupportNullValue()
            If Not LightGroups Is Nothing Then
                ' groups
                For Each group In LightGroups.Value
                    If Not group.LightValue.Value Is Nothing AndAlso group.LightValue.Value.ReferenceManagementEnabledProperty.Value Then
                        Dim value = group.LightValue.Value.GetValue(Of SmartSenseNumericValue)()

                        If Not (value Is Nothing) AndAlso value.IsConfigurableByUser Then
                            UpdateValueSupportNullValue(value)
                        End If
                    End If
                Next
            End If
        End Sub

        Private Sub UpdateValueSupportNullValue(value As SmartSenseNumericValue)
            ' For example, when SupportAutoMode is True the value is made to accept a null (auto)
            ' level, and the change is saved immediately.
            value.SupportNullValue.Value = SupportAutoMode.Value
            value.SupportNullValue.Save()
        End Sub

        Public Overrides Function GetGroupType() As Type
            Return GetType(SmartSenseLightGroup)
        End Function

        ''' <summary>
        ''' Returns a new list, which is empty when LightGroups is Nothing, so callers can modify it
        ''' without affecting the collection.
        ''' </summary>
        Public Overrides Function GetGroups() As List(Of SmartSenseGroup)
            Dim ret As New List(Of SmartSenseGroup)

            If Not LightGroups Is Nothing Then
                ret.AddRange(LightGroups.Value.ToList())
            End If

            Return ret
        End Function

        ''' <summary>
        ''' Called by the collection editor and during setup; the previous m_ManualChange value is
        ''' restored afterward instead of being cleared, so a caller already inside a manual change
        ''' keeps its flag.
        ''' </summary>
        Protected Sub AddLightGroupToCollection(prop As ObjectProperty, elementType As Type, index As Integer)
            Dim manual = m_ManualChange
            m_ManualChange = True
            Try
                ' Naming example: with Group1 and Group2 present, inserting at index 1 tries 2,
                ' finds it taken, and yields "Group3". In an empty collection, the name is index +
                ' 1 and is not checked.
                Dim grouIndex = If(LightGroups.Value.Count > 0,
                                   GetNextLightGroupNameIndex(index + 1),
                                   index + 1)

                Dim group = CType(GroupDefinitionManager.CreateGroup(elementType, "Group" & grouIndex), SmartSenseLightGroup)

                ' A new group copies a concrete global mode; under ByGroup it starts from its own
                ' default mode.
                If LightMode.Value = SmartSenseLightMode.ByGroup Then
                    group.LightMode.ResetToDefault()
                Else
                    group.LightMode.Value = LightMode.Value
                End If

                ' Labels are set before the insert, so the holders already show their display
                ' names when insert handlers run.
                UpdateValueHolderDisplayNameFromOwningProperty(group.LightValue.Value, group.LightValue)
                UpdateValueHolderDisplayNameFromOwningProperty(group.LightFeedbackValue.Value, group.LightFeedbackValue)

                ' Insert raises Inserted, and OnLightGroupAdded then assigns the group's values
                ' while m_ManualChange is still set.
                LightGroups.Value.Insert(index, group)
            Finally
                m_ManualChange = manual
            End Try
        End Sub

        ''' <summary>
        ''' Probes upward from the suggested number until no group uses that name; the loop ends
        ''' because the collection is finite.
        ''' </summary>
        Private Function GetNextLightGroupNameIndex(suggestedGroupNameIndex As Integer) As Integer
            Dim nextIndex = suggestedGroupNameIndex

            While Not IsLightGroupNameIndexAvailable(nextIndex)
                nextIndex += 1
            End While

            Return nextIndex
        End Function

        Private Function IsLightGroupNameIndexAvailable(index As Integer) As Boolean
            Dim groupName = "Group" & index

            For Each group In LightGroups.Value
                ' The comparison ignores case, so an existing "group2" also blocks number 2.
                If String.Equals(group.Name.Value, groupName, StringComparison.InvariantCultureIgnoreCase) Then
                    Return False
                End If
            Next

            Return True
        End Function

        ''' <summary>
        ''' Also called for replacement collections, which then get the same unique-name rule as the
        ''' initial one.
        ''' </summary>
        Private Sub RegisterLightGroupCollectionHandlers(collection As ObjectPropertyContainerCollection(Of SmartSenseLightGroup))
            collection.EnsureNamesUnique = True

            AddHandler collection.Inserted, AddressOf OnLightGroupAdded
            AddHandler collection.Removed, AddressOf OnLightGroupRemoved

            RegisterLightGroupsValueHoldersEventHandlers(collection)
        End Sub

        Private Sub UnregisterLightGroupCollectionHandlers(collection As ObjectPropertyContainerCollection(Of SmartSenseLightGroup))
            RemoveHandler collection.Inserted, AddressOf OnLightGroupAdded
            RemoveHandler collection.Removed, AddressOf OnLightGroupRemoved

            UnregisterLightGroupsValueHoldersEventHandlers(collection)
        End Sub

        ''' <summary>
        ''' Ignored during deserialization; otherwise it hooks the new group's light value, assigns
        ''' its light and feedback values, and sets its mode visibility, all flagged as a manual
        ''' change.
        ''' </summary>
        Private Sub OnLightGroupAdded(sender As Object, e As PowerListEventArgs(Of SmartSenseLightGroup))
            If Not InDeserializationProcess Then
                Dim previousManualChange = m_ManualChange

                m_ManualChange = True
                Try
                    Dim group = e.Element

                    If Not group Is Nothing Then
                        RegisterLightGroupValueHolderEventHandlers(group)
                        AssignLightGroupLightValue(group)
                        AssignLightGroupLightFeedbackValue(group)
                        UpdateLightGroupLightModeOperationalState(group)
                    End If
                Finally
                    m_ManualChange = previousManualChange
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Only unhooks the removed group's ValueCreated handler; any auto values the group had are
        ''' handled through OnValueUserRemoved or Cancel.
        ''' </summary>
        Private Sub OnLightGroupRemoved(sender As Object, e As PowerListEventArgs(Of SmartSenseLightGroup))
            If Not InDeserializationProcess Then
                Dim previousManualChange = m_ManualChange

                m_ManualChange = True
                Try
                    Dim group = e.Element

                    If Not group Is Nothing Then
                        UnregisterLightGroupValueHolderEventHandlers(group)
                    End If
                Finally
                    m_ManualChange = previousManualChange
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Under ByGroup nothing changes; any other mode overwrites every group's mode with it.
        ''' </summary>
        Private Sub UpdateLightGroupsLightModeValues(value As SmartSenseLightMode)
            If Not LightGroups Is Nothing AndAlso
               value <> SmartSenseLightMode.ByGroup Then
                For Each group In LightGroups.Value
                    group.LightMode.Value = value
                Next
            End If
        End Sub

        Private Sub RegisterLightGroupsValueHoldersEventHandlers(collection As ObjectPropertyContainerCollection(Of SmartSenseLightGroup))
            For Each group In collection
                RegisterLightGroupValueHolderEventHandlers(group)
            Next
        End Sub

        Private Sub UnregisterLightGroupsValueHoldersEventHandlers(collection As ObjectPropertyContainerCollection(Of SmartSenseLightGroup))
            For Each group In collection
                UnregisterLightGroupValueHolderEventHandlers(group)
            Next
        End Sub

        Private Sub RegisterLightGroupValueHolderEventHandlers(group As SmartSenseLightGroup)
            ' Removing the handler first keeps a single subscription even if a group is registered
            ' twice, because RemoveHandler on an absent handler has no effect.
            RemoveHandler group.LightValue.Value.ValueCreated, AddressOf OnLightValueValueHolderValueCreated
            AddHandler group.LightValue.Value.ValueCreated, AddressOf OnLightValueValueHolderValueCreated
        End Sub

        Private Sub UnregisterLightGroupValueHolderEventHandlers(group As SmartSenseLightGroup)
            RemoveHandler group.LightValue.Value.ValueCreated, AddressOf OnLightValueValueHolderValueCreated
        End Sub

        ''' <summary>
        ''' When a group's light value holder creates a new numeric value that the user can
        ''' configure, the current SupportAutoMode is applied to it right away.
        ''' </summary>
        Protected Overridable Sub OnLightValueValueHolderValueCreated(sender As Object, e As SmartSenseValueEventArgs)
            Dim value = TryCast(e.Value, SmartSenseNumericValue)

            If Not (value Is Nothing) AndAlso value.IsConfigurableByUser Then
                UpdateValueSupportNullValue(value)
            End If
        End Sub

        ''' <summary>
        ''' Adds the group mode visibility on top of the base attribute updates.
        ''' </summary>
        Protected Overrides Sub UpdateConfigurationAttributes()
            MyBase.UpdateConfigurationAttributes()
            UpdateOperationalStates()
        End Sub

        Private Sub UpdateOperationalStates()
            UpdateLightGroupsOperationalState()
        End Sub

        Private Sub UpdateLightGroupsOperationalState()
            If Not LightGroups Is Nothing Then
                For Each group In LightGroups.Value
                    UpdateLightGroupLightModeOperationalState(group)
                Next
            End If
        End Sub

        ''' <summary>
        ''' A group's mode selector is operational only under ByGroup; with a concrete global mode
        ''' it is hidden, because the group mode then mirrors the global one.
        ''' </summary>
        Private Sub UpdateLightGroupLightModeOperationalState(group As SmartSenseLightGroup)
            If Not group Is Nothing AndAlso Not group.LightMode Is Nothing Then
                If LightMode.Value = SmartSenseLightMode.ByGroup Then
                    group.LightMode.AddAttribute(New OperationalAttribute(True))
                Else
                    group.LightMode.AddAttribute(New OperationalAttribute(False, PropertyOperationState.Hidden))
                End If
            End If
        End Sub

        Private Sub AssignGlobalLightsValues()
            AssignGlobalLightValue()
            AssignGlobalLightFeedbackValue()
        End Sub

        ''' <summary>
        ''' An index of -1 means no value is referenced yet; a system global light value is then
        ''' created, its index is stored, and the holder is saved. An existing reference is kept.
        ''' </summary>
        Private Sub AssignGlobalLightValue()
            GlobalLightValue.Value.ReferenceManagementEnabledProperty.Value = True

            If GlobalLightValue.Value.ReferenceIndexProperty.Value = -1 Then
                GlobalLightValue.Value.ReferenceIndexProperty.Value = ValueManager.Factory.CreateSystemGlobalLightValue().Index
                GlobalLightValue.Save()
            End If
        End Sub

        Private Sub AssignGlobalLightFeedbackValue()
            GlobalLightFeedbackValue.Value.ReferenceManagementEnabledProperty.Value = True

            If GlobalLightFeedbackValue.Value.ReferenceIndexProperty.Value = -1 Then
                GlobalLightFeedbackValue.Value.ReferenceIndexProperty.Value = ValueManager.Factory.CreateSystemGlobalLightFeedbackValue().Index
                GlobalLightFeedbackValue.Save()
            End If
        End Sub

        Private Sub AssignLightGroupsValues()
            For Each group In LightGroups.Value
                AssignLightGroupLightValue(group)
                AssignLightGroupLightFeedbackValue(group)
            Next
        End Sub

        ''' <summary>
        ''' Turns on reference management for the group's light holder. Only a holder that had it
        ''' off and has no reference (-1) gets a new auto value, named "&lt;group name&gt;
        ''' &lt;holder name&gt;", for example "Group2 X" for a holder named X. Holders that were
        ''' already enabled are left untouched.
        ''' </summary>
        Private Sub AssignLightGroupLightValue(group As SmartSenseLightGroup)
            Dim initialValueChanged = True
            Dim initialValueEnabled = group.LightValue.Value.ReferenceManagementEnabledProperty.Value
            Dim registrationIndex = GetValueHolderAutoValueRegistrationInfosIndex(group.LightValue.Value)

            group.LightValue.Value.ReferenceManagementEnabledProperty.Value = True

            If initialValueEnabled <> group.LightValue.Value.ReferenceManagementEnabledProperty.Value Then
                Select Case group.LightValue.Value.ReferenceManagementEnabledProperty.Value
                    Case True
                        If initialValueChanged AndAlso
                            group.LightValue.Value.ReferenceIndexProperty.Value = -1 Then
                            CreateAndRegisterAutoValue(String.Format("{0} {1}", group.Name.Value, group.LightValue.Value.Name.Value), group.LightValue.Value)
                        End If
                    Case Else
                        If group.LightValue.Value.ReferenceIndexProperty.Value <> -1 AndAlso group.LightValue.Value.ReferenceIndexProperty.Value = registrationIndex Then
                            group.LightValue.Value.ReferenceIndexProperty.Value = -1
                            group.LightValue.Save()
                        End If
                End Select
            End If
        End Sub

        ''' <summary>
        ''' Same steps as AssignLightGroupLightValue, applied to the group's feedback holder.
        ''' </summary>
        Private Sub AssignLightGroupLightFeedbackValue(group As SmartSenseLightGroup)
            Dim initialValueChanged = True
            Dim initialValueEnabled = group.LightFeedbackValue.Value.ReferenceManagementEnabledProperty.Value
            Dim registrationIndex = GetValueHolderAutoValueRegistrationInfosIndex(group.LightFeedbackValue.Value)

            group.LightFeedbackValue.Value.ReferenceManagementEnabledProperty.Value = True

            If initialValueEnabled <> group.LightFeedbackValue.Value.ReferenceManagementEnabledProperty.Value Then
                Select Case group.LightFeedbackValue.Value.ReferenceManagementEnabledProperty.Value
                    Case True
                        If initialValueChanged AndAlso
                            group.LightFeedbackValue.Value.ReferenceIndexProperty.Value = -1 Then
                            CreateAndRegisterAutoValue(String.Format("{0} {1}", group.Name.Value, group.LightFeedbackValue.Value.Name.Value), group.LightFeedbackValue.Value)
                        End If
                    Case Else
                        If group.LightFeedbackValue.Value.ReferenceIndexProperty.Value <> -1 AndAlso group.LightFeedbackValue.Value.ReferenceIndexProperty.Value = registrationIndex Then
                            group.LightFeedbackValue.Value.ReferenceIndexProperty.Value = -1
                            group.LightFeedbackValue.Save()
                        End If
                End Select
            End If
        End Sub

        ''' <summary>
        ''' Maps every value-holder property found on each group to the holder's current value;
        ''' Cancel compares two such snapshots.
        ''' </summary>
        Protected Overrides Function GetGroupsValueHolderValues() As Dictionary(Of SmartSenseEntityValueHolder, SmartSenseValue)
            Dim ret As New Dictionary(Of SmartSenseEntityValueHolder, SmartSenseValue)

            For Each group In LightGroups.Value
                For Each prop In ObjectPropertyContainerHelper.GetContainerPropertiesOfValueType(group, GetType(SmartSenseEntityValueHolder), True)
                    ret.Add(CType(prop.Value, SmartSenseEntityValueHolder), CType(prop.Value, SmartSenseEntityValueHolder).GetValue())
                Next
            Next

            Return ret
        End Function

        ''' <summary>
        ''' The snapshot before the base rollback and the snapshot after it are compared by holder
        ''' identity, so auto values can be removed for holders that disappeared and created for
        ''' holders that came back without a value.
        ''' </summary>
        Public Overrides Sub Cancel()
            m_Cancelling = True
            Try
                Dim initValueHandlers = GetGroupsValueHolderValues()

                MyBase.Cancel()

                Dim valueHandlers = GetGroupsValueHolderValues()

                ' in this case we need to remove auto values
                For Each pair In initValueHandlers
                    Dim valueHolder = pair.Key

                    If Not valueHolder Is Nothing AndAlso
                       Not valueHandlers.ContainsKey(valueHolder) AndAlso
                       Not (pair.Value Is Nothing) AndAlso
                       GetValueHolderAutoValueRegistrationInfosIndex(valueHolder) = pair.Value.Index Then
                        TryRemoveAndUnregisterAutoValue(pair.Value.Index, valueHolder)
                    End If
                Next

                For Each pair In valueHandlers
                    Dim valueHolder = pair.Key

                    If Not valueHolder Is Nothing Then
                        ' A holder restored by the rollback gets a fresh auto value when it
                        ' manages references but has no value.
                        If Not initValueHandlers.ContainsKey(valueHolder) Then
                            If valueHolder.ReferenceManagementEnabledProperty.Value AndAlso
                               valueHolder.GetValue() Is Nothing Then
                                Dim group = valueHolder.NearestOwner(Of SmartSenseLightGroup)()
                                Dim name = If(group Is Nothing, valueHolder.Name.Value, String.Format("{0} {1}", group.Name.Value, valueHolder.Name.Value))

                                CreateAndRegisterAutoValue(name, valueHolder)
                            End If
                        ElseIf Not pair.Value Is initValueHandlers(valueHolder) Then
                            If valueHolder.ReferenceManagementEnabledProperty.Value Then
                                If valueHolder.GetValue() Is Nothing Then
                                    Dim group = valueHolder.NearestOwner(Of SmartSenseLightGroup)()
                                    Dim name = If(group Is Nothing, valueHolder.Name.Value, String.Format("{0} {1}", group.Name.Value, valueHolder.Name.Value))

                                    CreateAndRegisterAutoValue(name, valueHolder)
                                End If
                            Else
                                If initValueHandlers(valueHolder) IsNot Nothing AndAlso GetValueHolderAutoValueRegistrationInfosIndex(valueHolder) = initValueHandlers(valueHolder).Index Then
                                    TryRemoveAndUnregisterAutoValue(initValueHandlers(valueHolder).Index, valueHolder)
                                End If
                            End If
                        End If
                    End If
                Next
            Finally
                m_Cancelling = False
            End Try
        End Sub

        ''' <summary>
        ''' Overridable accessor that lets subclasses see whether a Cancel is in progress.
        ''' </summary>
        Protected Overridable Function IsCancelling() As Boolean
            Return m_Cancelling
        End Function

        ' called when a value is about to be removed because it is no longer than use by any Value Holder
        Protected Overrides Sub OnValueUserRemoved(sender As Object, e As SmartSenseValueUserRemovedEventArgs)
            ' Outside Cancel, a holder that stops using its registered auto value causes that
            ' value to be removed and unregistered; during Cancel, the reconciliation in Cancel
            ' handles it instead.
            MyBase.OnValueUserRemoved(sender, e)

            If Not IsCancelling() Then
                Dim valueHolder = TryCast(e.User, SmartSenseEntityValueHolder)

                If Not valueHolder Is Nothing AndAlso
                   GetValueHolderAutoValueRegistrationInfosIndex(valueHolder) = e.Value.Index Then
                    TryRemoveAndUnregisterAutoValue(e.Value.Index, valueHolder)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Lists all three modes, ByGroup, OnOff and Dimming, in that order, each keyed by its enum
        ''' value as a Double and labeled with its enum description.
        ''' </summary>
        Protected Function OnQueryLightMode() As List(Of PropertyEnumMember)
            Return New List(Of PropertyEnumMember) From {
                New PropertyEnumMember(CDbl(SmartSenseLightMode.ByGroup), EnumTools.GetEnumMemberDescription(GetType(SmartSenseLightMode), SmartSenseLightMode.ByGroup)),
                New PropertyEnumMember(CDbl(SmartSenseLightMode.OnOff), EnumTools.GetEnumMemberDescription(GetType(SmartSenseLightMode), SmartSenseLightMode.OnOff)),
                New PropertyEnumMember(CDbl(SmartSenseLightMode.Dimming), EnumTools.GetEnumMemberDescription(GetType(SmartSenseLightMode), SmartSenseLightMode.Dimming))
            }
        End Function

    End Class

End Namespace
