' Keeps a sunblind group definition in step with its collection of sunblind groups, which its
' collection attribute bounds at one to eight. A definition-wide mode either sets every group's
' mode or, as ByGroup, lets each group keep its own. Property-change and collection events reach
' OnPropertyChanged, OnSunblindGroupAdded and OnSunblindGroupRemoved. These re-run the Assign
' methods, which enable, create or clear the auto values behind each group's translation and
' rotation holders and behind the four global holders. They also re-run the Update methods, which
' set numeric ranges, null support and operational attributes. m_ManualChange stops the handlers'
' own writes from being handled again, m_Cancelling makes OnValueUserRemoved stand aside while
' Cancel reconciles auto values, and InternalSetupGroupDefinition must run to add a first group,
' attach the collection handlers and do the first assignment pass.
#Region "Imports"

Imports System.ComponentModel
Imports System.Linq
Imports Braretix.Shared
Imports Braretix.Shared.Collections
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools

#End Region

Namespace Configuration.IP.SmartSense

    ''' <summary>
    ''' Definition of a SmartSense sunblind group.
    ''' </summary>
    <Serializable()>
    <XmlElementName("SunblindGroupDefinition")>
    <DisplayName("Sunblinds")>
    <ObjectXmlWriter(GetType(SmartSenseSunblindGroupDefinitionXmlWriter))>
    Public Class SmartSenseSunblindGroupDefinition
        Inherits SmartSenseGroupDefinition

#Region "Constants"

        ''' <summary>
        ''' Used both as the DefaultValue of Name and as the result of GetDefaultName, so the two
        ''' always give the same text.
        ''' </summary>
        Public Const DefaultSunblindGroupDefinitionName As String = "Sunblinds"

        ''' <summary>
        ''' Lower bound of the group collection: the ManageableCollection attribute on
        ''' SunblindGroups uses it as MinCount, and InternalSetupGroupDefinition tops up a short
        ''' collection to this count.
        ''' </summary>
        Private Const MinSunblindGroups As Integer = 1
        ''' <summary>
        ''' Upper bound passed as MaxCount to the ManageableCollection attribute on SunblindGroups;
        ''' no method in this class checks it.
        ''' </summary>
        Private Const MaxSunblindGroups As Integer = 8

#End Region

#Region "Class Members"

        ''' <summary>
        ''' Re-entrancy guard: while it is True, ShouldHandleChange rejects property events, so
        ''' values written by this class's own handlers are not handled a second time. The methods
        ''' that can nest save and restore it rather than forcing it back to False. Because it is
        ''' NonSerialized, it is False on a freshly deserialized object.
        ''' </summary>
        <NonSerialized()> _
        Private m_ManualChange As Boolean

        ''' <summary>
        ''' True only while Cancel runs; IsCancelling reports it, so OnValueUserRemoved skips its
        ''' auto-value clean-up during the base cancel and Cancel reconciles the auto values itself
        ''' afterwards.
        ''' </summary>
        <NonSerialized()> _
        Private m_Cancelling As Boolean

#End Region

#Region "Properties"

#Region "IOwnedObject overrides"

#End Region


        ''' <summary>
        ''' The name of the sunblind definition.
        ''' </summary>
        <Category("General")>
        <DefaultValue(DefaultSunblindGroupDefinitionName)>
        <Cancellable(False)>
        <XmlRepresentation(XmlRepresentation.ElementValue)>
        <BindableProperty(False)>
        Public Overrides ReadOnly Property Name As GenericProperty(Of String)
            Get
                ' Returns the base property unchanged; it differs from the base only in the
                ' attributes above, such as the default name, the non-cancellable flag and the
                ' element-value XML form.
                Return MyBase.Name
            End Get
        End Property

        ''' <summary>
        ''' Indicates if the auto mode is supported.
        ''' </summary>
        <Category("Sunblinds")>
        <DisplayName("Support auto mode")>
        <DefaultValue(True)>
        <BindableProperty(False)>
        Public ReadOnly Property SupportAutoMode As GenericProperty(Of Boolean)
            Get
                ' The key must match the name registered in InitializeProperties. The value is
                ' copied into SupportNullValue of the groups' user-configurable translation and
                ' rotation values whenever it changes.
                Return Properties("SupportAutoMode")
            End Get
        End Property

        ''' <summary>
        ''' Sunblind mode.
        ''' </summary>
        <Category("Sunblinds")>
        <DisplayName("Mode")>
        <DefaultValue(SmartSenseSunblindMode.Translation)>
        <CustomEnumProvider("OnQuerySunblindMode", False, True)>
        <BindableProperty(False)>
        Public ReadOnly Property SunblindMode As GenericProperty(Of SmartSenseSunblindMode)
            Get
                ' Definition-wide mode. Any value other than ByGroup is pushed into every group
                ' and disables each group's own mode field, while ByGroup leaves each group its
                ' own mode. The choices offered come from OnQuerySunblindMode, which the
                ' CustomEnumProvider attribute names.
                Return Properties("SunblindMode")
            End Get
        End Property

        ''' <summary>
        ''' Global sunblind translation value holder.
        ''' </summary>
        <Category("Group")>
        <DisplayName("Global translation")>
        <MergeInParent(True)>
        <Browsable(False)>
        Public ReadOnly Property GlobalSunblindTranslationValue As GenericProperty(Of SmartSenseEntityValueHolder)
            Get
                ' AssignGlobalSunblindTranslationValue switches on this holder's reference
                ' management only when translation is supported. The same method gives the holder
                ' a system global value while its reference index is still -1.
                Return Properties("GlobalSunblindTranslationValue")
            End Get
        End Property

        ''' <summary>
        ''' Global sunblind translation feedback value holder.
        ''' </summary>
        <Category("Group")>
        <DisplayName("Global translation feedback")>
        <MergeInParent(True)>
        <Browsable(False)>
        Public ReadOnly Property GlobalSunblindTranslationFeedbackValue As GenericProperty(Of SmartSenseEntityValueHolder)
            Get
                ' Feedback counterpart of the global translation holder, enabled and filled by the
                ' same rule through AssignGlobalSunblindTranslationFeedbackValue.
                Return Properties("GlobalSunblindTranslationFeedbackValue")
            End Get
        End Property

        ''' <summary>
        ''' Global sunblind rotation value holder.
        ''' </summary>
        <Category("Group")>
        <DisplayName("Global rotation")>
        <MergeInParent(True)>
        <Browsable(False)>
        Public ReadOnly Property GlobalSunblindRotationValue As GenericProperty(Of SmartSenseEntityValueHolder)
            Get
                ' Global rotation holder. Its reference management follows
                ' SupportSunblindRotation, so it is enabled only when the definition mode or at
                ' least one group supports rotation.
                Return Properties("GlobalSunblindRotationValue")
            End Get
        End Property

        ''' <summary>
        ''' Global sunblind rotation feedback value holder.
        ''' </summary>
        <Category("Group")>
        <DisplayName("Global rotation feedback")>
        <MergeInParent(True)>
        <Browsable(False)>
        Public ReadOnly Property GlobalSunblindRotationFeedbackValue As GenericProperty(Of SmartSenseEntityValueHolder)
            Get
                ' Feedback counterpart of the global rotation holder, handled by
                ' AssignGlobalSunblindRotationFeedbackValue with the same rotation test.
                Return Properties("GlobalSunblindRotationFeedbackValue")
            End Get
        End Property

        ''' <summary>
        ''' Collection of sunblind groups.
        ''' </summary>
        <Category("Sunblinds")>
        <DisplayName("Groups")>
        <ManageableCollection(True, MinCount:=MinSunblindGroups, MaxCount:=MaxSunblindGroups, AddContentMethodName:="AddSunblindGroupToCollection")>
        <CollectionValidationMode(CollectionValidationMode.OnSectionCollapsing)>
        <BindableProperty(False)>
        Public ReadOnly Property SunblindGroups As GenericProperty(Of SmartSenseEntityOwnableObjectPropertyContainerCollection(Of SmartSenseSunblindGroup))
            Get
                ' Entries added through the collection editor go through
                ' AddSunblindGroupToCollection, which the ManageableCollection attribute names.
                ' RegisterSunblindGroupCollectionHandlers wires the collection's Inserted and
                ' Removed events to this class.
                Return Properties("SunblindGroups")
            End Get
        End Property

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Default constructor.
        ''' </summary>
        Public Sub New(ByVal index As Integer)
            ' Passes the index straight to the base group definition and adds nothing of its own;
            ' properties are registered in the InitializeProperties override below.
            MyBase.New(index)
        End Sub

        ''' <summary>
        ''' Deserialization constructor.
        ''' </summary>
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            ' The restored object starts with m_ManualChange and m_Cancelling False, because both
            ' are NonSerialized.
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' Initializes properties.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            ' Base properties must exist first, since the Name override above simply returns
            ' MyBase.Name.
            MyBase.InitializeProperties()

            ' Each name given here is the key that the matching getter passes to Properties(...);
            ' renaming one side without the other breaks that getter.
            AddProperty(New GenericProperty(Of Boolean)(Me, "SupportAutoMode"))
            AddProperty(New GenericProperty(Of SmartSenseSunblindMode)(Me, "SunblindMode"))
            ' Each global holder is built with a display name, the numeric value type, the
            ' sunblind category, a flag and a template name string, and starts as the property's
            ' initial value.
            AddProperty(New GenericProperty(Of SmartSenseEntityValueHolder)(Me, "GlobalSunblindTranslationValue", New SmartSenseEntityValueHolder("Global Sunblind Translation", SmartSenseValueType.Numeric, SmartSenseCategory.Sunblind, True, "SystemGlobalSunblindTranslationValueTemplate")))
            AddProperty(New GenericProperty(Of SmartSenseEntityValueHolder)(Me, "GlobalSunblindTranslationFeedbackValue", New SmartSenseEntityValueHolder("Global Sunblind Translation Feedback", SmartSenseValueType.Numeric, SmartSenseCategory.Sunblind, True, "SystemGlobalSunblindTranslationFeedbackValueTemplate")))
            AddProperty(New GenericProperty(Of SmartSenseEntityValueHolder)(Me, "GlobalSunblindRotationValue", New SmartSenseEntityValueHolder("Global Sunblind Rotation", SmartSenseValueType.Numeric, SmartSenseCategory.Sunblind, True, "SystemGlobalSunblindRotationValueTemplate")))
            AddProperty(New GenericProperty(Of SmartSenseEntityValueHolder)(Me, "GlobalSunblindRotationFeedbackValue", New SmartSenseEntityValueHolder("Global Sunblind Rotation Feedback", SmartSenseValueType.Numeric, SmartSenseCategory.Sunblind, True, "SystemGlobalSunblindRotationFeedbackValueTemplate")))
            ' The collection starts empty; InternalSetupGroupDefinition later inserts the first
            ' group.
            AddProperty(New GenericProperty(Of SmartSenseEntityOwnableObjectPropertyContainerCollection(Of SmartSenseSunblindGroup))(Me, "SunblindGroups", New SmartSenseEntityOwnableObjectPropertyContainerCollection(Of SmartSenseSunblindGroup)))

            'Setup some initial properties.
            GlobalSunblindTranslationValue.Value.ReferenceManagementEnabledProperty.Value = False
            ' The global holders start with reference management off; the AssignGlobal methods
            ' later set the flag from SupportSunblindTranslation or SupportSunblindRotation.
            GlobalSunblindTranslationFeedbackValue.Value.ReferenceManagementEnabledProperty.Value = False

            ' The rotation holders are switched off in the same way;
            ' AssignGlobalSunblindRotationValue and its feedback counterpart decide their final
            ' state.
            GlobalSunblindRotationValue.Value.ReferenceManagementEnabledProperty.Value = False
            GlobalSunblindRotationFeedbackValue.Value.ReferenceManagementEnabledProperty.Value = False

            'The collection contains auto-create objects
            SunblindGroups.Value.EnsureNamesUnique = True

            ' Save runs only after every property has been added and its initial flags have been
            ' set.
            Save()
        End Sub

        ''' <summary>
        ''' Gets the default name for the group definition.
        ''' </summary>
        Protected Overrides Function GetDefaultName() As String
            ' Returns the same text as the DefaultValue on Name, through the shared constant.
            Return DefaultSunblindGroupDefinitionName
        End Function

        ''' <summary>
        ''' Indicates if sunblind translation can be used.
        ''' </summary>
        Public Function SupportSunblindTranslation() As Boolean
            ' Without a mode property nothing can be decided, so translation is reported as
            ' unsupported.
            If SunblindMode Is Nothing Then
                Return False
            End If

            ' The definition mode is tested first through the shared static check on
            ' SmartSenseSunblindGroup; a positive answer makes the per-group loop unnecessary.
            If SmartSenseSunblindGroup.SupportSunblindTranslation(SunblindMode.Value) Then
                Return True
            End If

            If SunblindGroups Is Nothing Then
                Return False
            End If

            ' Otherwise a single group that supports translation is enough; with no groups the
            ' result is False.
            For Each group In SunblindGroups.Value
                If group.SupportSunblindTranslation() Then
                    Return True
                End If
            Next

            Return False
        End Function

        ''' <summary>
        ''' Indicates if sunblind rotation can be used.
        ''' </summary>
        Public Function SupportSunblindRotation() As Boolean
            ' Same structure as SupportSunblindTranslation, but it tests rotation: first the
            ' definition mode, then any one group.
            If SunblindMode Is Nothing Then
                Return False
            End If

            If SmartSenseSunblindGroup.SupportSunblindRotation(SunblindMode.Value) Then
                Return True
            End If

            If SunblindGroups Is Nothing Then
                Return False
            End If

            ' Stops at the first group with rotation. This result also gates the global angle
            ' methods below and the enabled flag of both global rotation holders.
            For Each group In SunblindGroups.Value
                If group.SupportSunblindRotation() Then
                    Return True
                End If
            Next

            Return False
        End Function

        ''' <summary>
        ''' Gets the global sunblind mode.
        ''' </summary>
        Public Function GetGlobalSunblindMode() As SmartSenseSunblindMode
            ' Start value for the fold below: ByGroup means no group with a concrete mode has been
            ' seen yet, so the first such group sets the value.
            Dim globalMode As SmartSenseSunblindMode = SmartSenseSunblindMode.ByGroup

            'Only process following the global mode
            If SunblindMode Is Nothing Then
                ' Without a mode property, Translation is the fallback, the same value returned
                ' for an empty collection.
                Return SmartSenseSunblindMode.Translation
            End If

            ' A concrete definition mode is returned as it is, without looking at the groups.
            If SunblindMode.Value <> SmartSenseSunblindMode.ByGroup Then
                Return SunblindMode.Value
            End If

            'Sunblind by groups, check for the groups
            If SunblindGroups Is Nothing OrElse SunblindGroups.Value.Count = 0 Then
                Return SmartSenseSunblindMode.Translation
            End If

            ' Combines the group modes with the precedence TranslationRotation90 over
            ' TranslationRotation180 over Translation. Groups Translation, TranslationRotation180,
            ' TranslationRotation90 give Translation, then TranslationRotation180, then
            ' TranslationRotation90. Groups TranslationRotation90, Translation stay at
            ' TranslationRotation90, because no case lowers it. Only the first matching case runs.
            ' A group still set to ByGroup copies ByGroup into the running value, so if every
            ' group is ByGroup the result is ByGroup.
            For Each group In SunblindGroups.Value
                Select Case True
                    Case globalMode = SmartSenseSunblindMode.ByGroup
                        globalMode = group.SunblindMode.Value
                    Case globalMode = SmartSenseSunblindMode.Translation AndAlso group.SunblindMode.Value = SmartSenseSunblindMode.TranslationRotation90
                        globalMode = SmartSenseSunblindMode.TranslationRotation90
                    Case globalMode = SmartSenseSunblindMode.Translation AndAlso group.SunblindMode.Value = SmartSenseSunblindMode.TranslationRotation180
                        globalMode = SmartSenseSunblindMode.TranslationRotation180
                    Case globalMode = SmartSenseSunblindMode.TranslationRotation180 AndAlso group.SunblindMode.Value = SmartSenseSunblindMode.TranslationRotation90
                        globalMode = SmartSenseSunblindMode.TranslationRotation90
                End Select
            Next

            Return globalMode
        End Function

        ''' <summary>
        ''' Gets the global sunblind rotation minimum angle.
        ''' </summary>
        Public Function GetGlobalSunblindRotationMinimumAngle() As Double
            ' Running minimum, seeded with the maximum angle that Translation mode reports; each
            ' rotating group's minimum can only lower it.
            Dim angle As Double = SmartSenseSunblindGroup.GetSunblindRotationMaximumAngle(SmartSenseSunblindMode.Translation)

            'Only process when sunblind rotation is supported by the sunblind groups.
            If Not SupportSunblindRotation() Then
                ' With no rotation anywhere, the minimum angle of Translation mode is returned.
                Return SmartSenseSunblindGroup.GetSunblindRotationMinimumAngle(SmartSenseSunblindMode.Translation)
            End If

            'Only process following the global mode
            If SunblindMode.Value <> SmartSenseSunblindMode.ByGroup Then
                ' A concrete definition mode fixes the range for every group, so the static
                ' minimum for that mode is used directly.
                Return SmartSenseSunblindGroup.GetSunblindRotationMinimumAngle(SunblindMode.Value)
            End If

            'Sunblind by groups, check for the groups
            If SunblindGroups Is Nothing OrElse SunblindGroups.Value.Count = 0 Then
                ' Reached only with ByGroup and an empty collection; the static minimum for
                ' ByGroup is returned.
                Return SmartSenseSunblindGroup.GetSunblindRotationMinimumAngle(SunblindMode.Value)
            End If

            ' Groups without rotation are skipped, so a Translation-only group cannot pull the
            ' minimum. Example: if two rotating groups report 10 and -5 and both are below the
            ' seed, the result is -5.
            For Each group In SunblindGroups.Value
                If Not group.SupportSunblindRotation() Then
                    Continue For
                End If

                Dim mini As Double = group.GetSunblindRotationMinimumAngle()
                If mini < angle Then
                    angle = mini
                End If
            Next

            Return angle
        End Function

        ''' <summary>
        ''' Gets the global sunblind rotation maximum angle.
        ''' </summary>
        Public Function GetGlobalSunblindRotationMaximumAngle() As Double
            ' Running maximum, seeded with the minimum angle of Translation mode and raised by
            ' each rotating group's maximum; this mirrors the minimum search above.
            Dim angle As Double = SmartSenseSunblindGroup.GetSunblindRotationMinimumAngle(SmartSenseSunblindMode.Translation)

            'Only process when sunblind rotation is supported by the sunblind groups.
            If Not SupportSunblindRotation() Then
                Return SmartSenseSunblindGroup.GetSunblindRotationMaximumAngle(SmartSenseSunblindMode.Translation)
            End If

            'Only process following the global mode
            If SunblindMode.Value <> SmartSenseSunblindMode.ByGroup Then
                Return SmartSenseSunblindGroup.GetSunblindRotationMaximumAngle(SunblindMode.Value)
            End If

            'Sunblind by groups, check for the groups
            If SunblindGroups Is Nothing OrElse SunblindGroups.Value.Count = 0 Then
                Return SmartSenseSunblindGroup.GetSunblindRotationMaximumAngle(SunblindMode.Value)
            End If

            For Each group In SunblindGroups.Value
                If Not group.SupportSunblindRotation() Then
                    Continue For
                End If

                ' Example: if rotating groups report maxima of 90 and 180 and both exceed the
                ' seed, the result is 180.
                Dim maxi As Double = group.GetSunblindRotationMaximumAngle()
                If maxi > angle Then
                    angle = maxi
                End If
            Next

            Return angle
        End Function

        ''' <summary>
        ''' Sets up the group definition.
        ''' </summary>
        Protected Overrides Sub InternalSetupGroupDefinition()
            ' Base setup runs first; then the global holders are allowed static values before any
            ' group is touched.
            MyBase.InternalSetupGroupDefinition()

            'Setup value holders
            SetupValueHolders()

            'Initialize the groups collection
            If SunblindGroups Is Nothing Then
                Return
            End If

            ' Tops the collection up to MinSunblindGroups. With the minimum of 1, an empty
            ' collection runs one iteration, which inserts a group at index 0, and a collection
            ' that already has groups runs none.
            For i = SunblindGroups.Value.Count To MinSunblindGroups - 1 Step 1
                AddSunblindGroupToCollection(SunblindGroups, GetType(SmartSenseSunblindGroup), 0)
            Next

            ' Walks every group already in the collection, including any inserted by the loop
            ' above, and attaches its value-holder handlers. It then listens for later inserts and
            ' removals.
            RegisterSunblindGroupCollectionHandlers(SunblindGroups.Value)

            ' Per-group values are assigned first, then the global ones, then the operational
            ' attributes. The global pass relies on SupportSunblindTranslation and
            ' SupportSunblindRotation, which read the group modes.
            AssignSunblindGroupsValues()
            AssignGlobalSunblindsValues()
            UpdateConfigurationAttributes()

            ' Saves the state reached once setup is complete.
            Save()
        End Sub

        ''' <summary>
        ''' Setups the sunblind group definition's value holders.
        ''' </summary>
        Protected Overridable Sub SetupValueHolders()
            ' Switches CanUseStaticValue on for all four global holders; the method is
            ' overridable, so subclasses can change which holders allow a static value.
            GlobalSunblindTranslationValue.Value.CanUseStaticValue.Value = True
            GlobalSunblindTranslationFeedbackValue.Value.CanUseStaticValue.Value = True
            GlobalSunblindRotationValue.Value.CanUseStaticValue.Value = True
            GlobalSunblindRotationFeedbackValue.Value.CanUseStaticValue.Value = True
        End Sub

        ''' <summary>
        ''' Indicates if the change event should be handled.
        ''' </summary>
        Protected Function ShouldHandleChange(e As PropertyValueChangedEventArgs) As Boolean
            ' Changes written by this class's own handlers, marked by m_ManualChange, are ignored
            ' so they are not handled a second time.
            If m_ManualChange Then
                Return False
            End If

            ' Events whose root value did not actually change carry nothing to react to.
            If Not e.RootEvent.ValueChanged Then
                Return False
            End If

            ' While deserializing, values are being restored rather than edited, so the derived
            ' configuration is not recomputed.
            If InDeserializationProcess Then
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Indicates if the attributes should be handled.
        ''' </summary>
        Protected Function ShouldHandleAttributes() As Boolean
            ' Attribute updates are skipped while deserializing and inside an update batch
            ' (InUpdate).
            If InDeserializationProcess Then
                Return False
            End If

            If InUpdate Then
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Handles the property changed event.
        ''' </summary>
        ''' <param name="e">The event data.</param>
        Protected Overrides Sub OnPropertyChanged(e As PropertyValueChangedEventArgs)

            'Intial setup of the value holders
            If TypeOf e.RootEvent.NewValue Is SmartSenseEntityValueHolder AndAlso e.RootEvent.ValueChanged Then
                ' Runs for any holder assigned as a property value, before the ShouldHandleChange
                ' test and regardless of it, so a holder receives its display name even during
                ' deserialization or nested changes.
                UpdateValueHolderDisplayNameFromOwningProperty(e.RootEvent.NewValue, e.RootEvent.Property)
            End If

            'Handle collection changes
            If e.RootEvent.Property Is SunblindGroups AndAlso e.RootEvent.ValueChanged Then
                ' When the whole collection object is replaced, the handlers move from the old
                ' instance to the new one; left in place, they would let the old collection keep
                ' calling into this definition.
                If e.OldValue IsNot Nothing Then
                    UnregisterSunblindGroupCollectionHandlers(e.OldValue)
                End If

                If e.NewValue IsNot Nothing Then
                    RegisterSunblindGroupCollectionHandlers(e.NewValue)
                End If
            End If

            ' Set for the whole dispatch, so any property events raised by the updates below
            ' return early from ShouldHandleChange; Finally clears it even if an update throws.
            If ShouldHandleChange(e) Then
                m_ManualChange = True

                Try
                    ' Select Case True takes only the first matching case. The third case tests
                    ' e.Property rather than the root property, so it matches changes raised
                    ' inside the group collection, such as a group's SunblindMode.
                    Select Case True
                        Case e.RootEvent.Property Is SupportAutoMode
                            UpdateConfigurationAfterSupportAutoModeChanged()
                        Case e.RootEvent.Property Is SunblindMode
                            UpdateConfigurationAfterSunblindModeChanged()
                            'Handle collection changes
                        Case e.Property Is SunblindGroups AndAlso _
                             e.RootEvent.ValueChanged
                            UpdateConfigurationAfterSunblindGroupsValueChanged(e)

                    End Select

                Finally
                    m_ManualChange = False
                End Try
            End If

            ' The base handler runs last, after this class has updated the dependent values.
            MyBase.OnPropertyChanged(e)
        End Sub

        ''' <summary>
        ''' Updates a value holder's display name from the owning property.
        ''' </summary>
        Private Sub UpdateValueHolderDisplayNameFromOwningProperty(ByVal valueHolder As SmartSenseEntityValueHolder, ByVal owningProp As ObjectProperty)
            ' Copies the DisplayName attribute of the property that owns the holder onto the
            ' holder's ReferenceIndexProperty; a property without that attribute leaves the holder
            ' untouched. For example, a holder stored in GlobalSunblindRotationValue receives
            ' "Global rotation".
            Dim propDisplayAttribute = owningProp.GetAttribute(Of DisplayNameAttribute)()
            If propDisplayAttribute IsNot Nothing Then
                valueHolder.ReferenceIndexProperty.AddAttribute(New DisplayNameAttribute(propDisplayAttribute.DisplayName))
            End If
        End Sub


#Region "Event Handlers"

        ''' <summary>
        ''' Reacts to a SupportAutoMode edit by copying the new flag into SupportNullValue of the
        ''' groups' user-configurable translation and rotation values.
        ''' </summary>
        Private Sub UpdateConfigurationAfterSupportAutoModeChanged()
            If InCopy Then
                'Do not process when copying
                Return
            End If

            UpdateSunblindGroupsValuesSupportNullValue()
        End Sub

        ''' <summary>
        ''' Order matters. Group modes are overwritten first, so the Assign and range passes that
        ''' follow read the new per-group modes. Operational attributes come last, and only outside
        ''' deserialization and update batches.
        ''' </summary>
        Private Sub UpdateConfigurationAfterSunblindModeChanged()
            UpdateSunblindGroupsSunblindModeValues(SunblindMode.Value)

            AssignSunblindGroupsValues()
            UpdateSunblindGroupsValuesRange()
            AssignGlobalSunblindsValues()

            If Not ShouldHandleAttributes() Then
                Return
            End If

            UpdateSunblindGroupsOperationalState()
        End Sub

        ''' <summary>
        ''' Acts only when the changed property is a group's SunblindMode; any other nested change
        ''' returns here. The globals are reassigned first, because the group's new mode can change
        ''' overall translation or rotation support. The group's four holders, ranges and
        ''' operational states follow.
        ''' </summary>
        Private Sub UpdateConfigurationAfterSunblindGroupsValueChanged(e As PropertyValueChangedEventArgs)
            If Not ShouldHandleAttributes() Then
                Return
            End If

            Dim value = TryCast(e.RootEvent.Property.Owner, SmartSenseSunblindGroup)
            If value Is Nothing OrElse e.RootEvent.Property IsNot value.SunblindMode Then
                Return
            End If

            AssignGlobalSunblindsValues()
            AssignSunblindGroupSunblindTranslationValue(value)
            AssignSunblindGroupSunblindTranslationFeedbackValue(value)
            AssignSunblindGroupSunblindRotationValue(value)
            AssignSunblindGroupSunblindRotationFeedbackValue(value)

            UpdateSunblindGroupValuesRange(value)
            UpdateSunblindGroupSunblindTranslationValuesOperationalState(value)
            UpdateSunblindGroupSunblindRotationValuesOperationalState(value)
        End Sub

        ''' <summary>
        ''' Feedback holders are left alone here. Only translation and rotation holders with
        ''' reference management on, holding a numeric value the user can configure, have
        ''' SupportNullValue updated.
        ''' </summary>
        Private Sub UpdateSunblindGroupsValuesSupportNullValue()
            If SunblindGroups Is Nothing Then
                Return
            End If

            For Each item In SunblindGroups.Value
                If item.SunblindTranslationValue.Value IsNot Nothing AndAlso item.SunblindTranslationValue.Value.ReferenceManagementEnabledProperty.Value Then
                    Dim cf = item.SunblindTranslationValue.Value.GetValue(Of SmartSenseNumericValue)()
                    If cf IsNot Nothing AndAlso cf.IsConfigurableByUser Then
                        UpdateValueSupportNullValue(cf)
                    End If
                End If

                If item.SunblindRotationValue.Value IsNot Nothing AndAlso item.SunblindRotationValue.Value.ReferenceManagementEnabledProperty.Value Then
                    Dim cf = item.SunblindRotationValue.Value.GetValue(Of SmartSenseNumericValue)()
                    If cf IsNot Nothing AndAlso cf.IsConfigurableByUser Then
                        UpdateValueSupportNullValue(cf)
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Copies SupportAutoMode into the value's SupportNullValue and saves that property at
        ''' once.
        ''' </summary>
        Private Sub UpdateValueSupportNullValue(value As SmartSenseNumericValue)
            value.SupportNullValue.Value = SupportAutoMode.Value
            value.SupportNullValue.Save()
        End Sub

        ''' <summary>
        ''' Applies the rotation ranges to every group; a Nothing collection means there is nothing
        ''' to update.
        ''' </summary>
        Private Sub UpdateSunblindGroupsValuesRange()
            If SunblindGroups Is Nothing Then
                Return
            End If

            For Each item In SunblindGroups.Value
                UpdateSunblindGroupValuesRange(item)
            Next
        End Sub

        ''' <summary>
        ''' Ranges are set only on the rotation value and the rotation feedback; translation values
        ''' keep whatever range they have. The group's own mode decides the range under ByGroup;
        ''' otherwise the definition's mode does.
        ''' </summary>
        Private Sub UpdateSunblindGroupValuesRange(group As SmartSenseSunblindGroup)
            'Sunblind rotation
            If group.SunblindRotationValue.Value IsNot Nothing AndAlso group.SunblindRotationValue.Value.ReferenceManagementEnabledProperty.Value Then
                Dim cf = group.SunblindRotationValue.Value.GetValue(Of SmartSenseNumericValue)()
                If cf IsNot Nothing AndAlso cf.IsConfigurableByUser Then
                    If SunblindMode.Value = SmartSenseSunblindMode.ByGroup Then
                        UpdateValueRange(cf, group.SunblindMode.Value)
                    Else
                        UpdateValueRange(cf, SunblindMode.Value)
                    End If
                End If
            End If

            'Sunblind rotation feedback
            If group.SunblindRotationFeedbackValue.Value IsNot Nothing AndAlso group.SunblindRotationFeedbackValue.Value.ReferenceManagementEnabledProperty.Value Then
                Dim cf = group.SunblindRotationFeedbackValue.Value.GetValue(Of SmartSenseNumericValue)()
                If cf IsNot Nothing AndAlso cf.IsConfigurableByUser Then
                    If SunblindMode.Value = SmartSenseSunblindMode.ByGroup Then
                        UpdateValueRange(cf, group.SunblindMode.Value)
                    Else
                        UpdateValueRange(cf, SunblindMode.Value)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' ByGroup has no angle range of its own, and the zero enum value is skipped as well, so
        ''' for both the value's range is left unchanged. For any other mode, the static minimum and
        ''' maximum of that mode become the value's bounds.
        ''' </summary>
        Private Sub UpdateValueRange(ByVal value As SmartSenseNumericValue, mode As SmartSenseSunblindMode)
            If mode = SmartSenseSunblindMode.ByGroup OrElse _
               mode = 0 Then
                Return
            End If

            UpdateValueRange(value, SmartSenseSunblindGroup.GetSunblindRotationMinimumAngle(mode), SmartSenseSunblindGroup.GetSunblindRotationMaximumAngle(mode))
        End Sub

        ''' <summary>
        ''' UseRange is written and saved only when it is off, which avoids a redundant write;
        ''' Minimum and Maximum are always written and saved.
        ''' </summary>
        Private Sub UpdateValueRange(ByVal value As SmartSenseNumericValue, minimum As Double, maximum As Double)
            If Not value.UseRange.Value Then
                value.UseRange.Value = True
                value.UseRange.Save()
            End If

            value.Minimum.Value = minimum
            value.Minimum.Save()

            value.Maximum.Value = maximum
            value.Maximum.Save()
        End Sub

        ''' <summary>
        ''' Gets the type for sunblind groups.
        ''' </summary>
        Public Overrides Function GetGroupType() As System.Type
            ' The same group type that InternalSetupGroupDefinition asks
            ' AddSunblindGroupToCollection to create.
            Return GetType(SmartSenseSunblindGroup)
        End Function

        ''' <summary>
        ''' Gets the sunblind group objects.
        ''' </summary>
        Public Overrides Function GetGroups() As System.Collections.Generic.List(Of SmartSenseGroup)
            ' Builds a new list on each call, so callers can change it without affecting
            ' SunblindGroups; the group objects themselves are shared. A Nothing collection yields
            ' an empty list.
            Dim list As List(Of SmartSenseGroup) = New List(Of SmartSenseGroup)

            If SunblindGroups IsNot Nothing Then
                list.AddRange(SunblindGroups.Value.ToList())
            End If

            Return list
        End Function

#End Region

#Region "Collection Management"

        ''' <summary>
        ''' Insert routine named in the ManageableCollection attribute; InternalSetupGroupDefinition
        ''' also calls it. m_ManualChange is saved and restored, so a call nested inside another
        ''' guarded handler leaves the outer flag as it was.
        ''' </summary>
        Protected Sub AddSunblindGroupToCollection(ByVal prop As ObjectProperty, ByVal elementType As Type, ByVal index As Integer)
            Dim bak As Boolean = m_ManualChange
            m_ManualChange = True

            Try
                Dim groupNameIndex As Integer
                ' Names follow the pattern Group<n>, with n starting at index + 1. Example: with
                ' Group1 and Group2 present and an insert at index 1, Group2 is taken, the search
                ' moves to 3, and the new group is named Group3. An empty collection uses index +
                ' 1 without searching.
                If SunblindGroups.Value.Count > 0 Then
                    groupNameIndex = GetNextSunblindGroupNameIndex(index + 1)
                Else
                    'The collection is empty
                    groupNameIndex = index + 1
                End If

                Dim group As SmartSenseSunblindGroup = GroupDefinitionManager.CreateGroup(elementType, "Group" & groupNameIndex)
                ' Under ByGroup the new group gets its default mode; otherwise it inherits the
                ' definition's mode, which keeps every group aligned with a concrete definition
                ' mode.
                If SunblindMode.Value = SmartSenseSunblindMode.ByGroup Then
                    group.SunblindMode.ResetToDefault()
                Else
                    group.SunblindMode.Value = SunblindMode.Value
                End If

                ' Each of the group's four holders takes the DisplayName of the group property
                ' that owns it.
                UpdateValueHolderDisplayNameFromOwningProperty(group.SunblindTranslationValue.Value, group.SunblindTranslationValue)
                UpdateValueHolderDisplayNameFromOwningProperty(group.SunblindTranslationFeedbackValue.Value, group.SunblindTranslationFeedbackValue)
                UpdateValueHolderDisplayNameFromOwningProperty(group.SunblindRotationValue.Value, group.SunblindRotationValue)
                UpdateValueHolderDisplayNameFromOwningProperty(group.SunblindRotationFeedbackValue.Value, group.SunblindRotationFeedbackValue)

                ' The group is inserted only after its name, mode and display names are set, so
                ' anything reacting to the insert sees a fully prepared group.
                SunblindGroups.Value.Insert(index, group)
            Finally
                m_ManualChange = bak
            End Try
        End Sub

        ''' <summary>
        ''' Probes upward from the suggested index until IsSunblindGroupNameIndexAvailable accepts
        ''' one; the loop ends because the collection holds only a finite number of names.
        ''' </summary>
        Private Function GetNextSunblindGroupNameIndex(ByVal suggestedGroupNameIndex As Integer) As Integer
            Dim nextIndex = suggestedGroupNameIndex

            While Not IsSunblindGroupNameIndexAvailable(nextIndex)
                nextIndex += 1
            End While

            Return nextIndex
        End Function

        ''' <summary>
        ''' Compares with the invariant culture and ignores case, so a group named "group3" also
        ''' blocks index 3.
        ''' </summary>
        Private Function IsSunblindGroupNameIndexAvailable(ByVal index As Integer) As Boolean
            Dim name = "Group" & index

            For Each group In SunblindGroups.Value
                If String.Equals(group.Name.Value, name, StringComparison.InvariantCultureIgnoreCase) Then
                    Return False
                End If
            Next
            Return True
        End Function

        ''' <summary>
        ''' EnsureNamesUnique is set again here, so a collection that replaces the original one gets
        ''' the same rule.
        ''' </summary>
        Private Sub RegisterSunblindGroupCollectionHandlers(collection As ObjectPropertyContainerCollection(Of SmartSenseSunblindGroup))
            collection.EnsureNamesUnique = True

            AddHandler collection.Inserted, AddressOf OnSunblindGroupAdded
            AddHandler collection.Removed, AddressOf OnSunblindGroupRemoved

            RegisterSunblindGroupsValueHoldersEventHandlers(collection)
        End Sub

        ''' <summary>
        ''' Must mirror RegisterSunblindGroupCollectionHandlers exactly; a handler attached twice
        ''' without being removed runs twice for each event.
        ''' </summary>
        Private Sub UnregisterSunblindGroupCollectionHandlers(collection As ObjectPropertyContainerCollection(Of SmartSenseSunblindGroup))
            RemoveHandler collection.Inserted, AddressOf OnSunblindGroupAdded
            RemoveHandler collection.Removed, AddressOf OnSunblindGroupRemoved

            UnregisterSunblindGroupsValueHoldersEventHandlers(collection)
        End Sub

        ''' <summary>
        ''' Inserts seen during deserialization are ignored; otherwise the new group is wired up,
        ''' its values are assigned and its attributes are set, all with m_ManualChange held True.
        ''' </summary>
        Private Sub OnSunblindGroupAdded(sender As Object, e As PowerListEventArgs(Of SmartSenseSunblindGroup))
            If InDeserializationProcess Then
                Return
            End If

            Dim bak As Boolean = m_ManualChange
            m_ManualChange = True

            Try
                Dim group As SmartSenseSunblindGroup = e.Element
                If group Is Nothing Then
                    Return
                End If

                RegisterSunblindGroupValueHolderEventHandlers(group)

                ' The globals are reassigned first, because a new rotating group can switch on
                ' global rotation support; then the group's own four holders and operational
                ' attributes are set.
                AssignGlobalSunblindsValues()

                AssignSunblindGroupSunblindTranslationValue(group)
                AssignSunblindGroupSunblindTranslationFeedbackValue(group)
                AssignSunblindGroupSunblindRotationValue(group)
                AssignSunblindGroupSunblindRotationFeedbackValue(group)

                UpdateSunblindGroupSunblindModeOperationalState(group)
                UpdateSunblindGroupSunblindTranslationValuesOperationalState(group)
                UpdateSunblindGroupSunblindRotationValuesOperationalState(group)
            Finally
                m_ManualChange = bak
            End Try
        End Sub

        ''' <summary>
        ''' Recalculates the globals, since the removed group may have been the only one with
        ''' rotation, and detaches the ValueCreated handlers from the removed group's holders.
        ''' </summary>
        Private Sub OnSunblindGroupRemoved(sender As Object, e As PowerListEventArgs(Of SmartSenseSunblindGroup))
            If InDeserializationProcess Then
                Return
            End If

            Dim bak As Boolean = m_ManualChange
            m_ManualChange = True

            Try
                Dim group As SmartSenseSunblindGroup = e.Element
                If group Is Nothing Then
                    Return
                End If

                AssignGlobalSunblindsValues()

                UnregisterSunblindGroupValueHolderEventHandlers(group)
            Finally
                m_ManualChange = bak
            End Try
        End Sub

        ''' <summary>
        ''' Pushes a concrete definition mode into every group; ByGroup leaves the group modes
        ''' untouched. The caller has already set m_ManualChange, so any property events these
        ''' writes raise return early from ShouldHandleChange, and the per-group handler does not
        ''' run once for each group.
        ''' </summary>
        Private Sub UpdateSunblindGroupsSunblindModeValues(value As SmartSenseSunblindMode)
            If SunblindGroups Is Nothing OrElse value = SmartSenseSunblindMode.ByGroup Then
                Return
            End If

            For Each group In SunblindGroups.Value
                group.SunblindMode.Value = value
            Next
        End Sub

        Private Sub RegisterSunblindGroupsValueHoldersEventHandlers(collection As ObjectPropertyContainerCollection(Of SmartSenseSunblindGroup))
            For Each group In collection
                RegisterSunblindGroupValueHolderEventHandlers(group)
            Next
        End Sub

        Private Sub UnregisterSunblindGroupsValueHoldersEventHandlers(collection As ObjectPropertyContainerCollection(Of SmartSenseSunblindGroup))
            For Each group In collection
                UnregisterSunblindGroupValueHolderEventHandlers(group)
            Next
        End Sub

        ''' <summary>
        ''' Three of the group's holders are watched for newly created values, and the translation
        ''' feedback holder is not among them. The ValueCreated handlers below apply null support
        ''' and ranges to such values.
        ''' </summary>
        Private Sub RegisterSunblindGroupValueHolderEventHandlers(group As SmartSenseSunblindGroup)
            AddHandler group.SunblindTranslationValue.Value.ValueCreated, AddressOf OnSunblindTranslationValueHolderValueCreated
            AddHandler group.SunblindRotationValue.Value.ValueCreated, AddressOf OnSunblindRotationValueHolderValueCreated
            AddHandler group.SunblindRotationFeedbackValue.Value.ValueCreated, AddressOf OnSunblindRotationFeedbackValueHolderValueCreated
        End Sub

        ''' <summary>
        ''' Removes the same three handlers that RegisterSunblindGroupValueHolderEventHandlers adds.
        ''' </summary>
        Private Sub UnregisterSunblindGroupValueHolderEventHandlers(group As SmartSenseSunblindGroup)
            RemoveHandler group.SunblindTranslationValue.Value.ValueCreated, AddressOf OnSunblindTranslationValueHolderValueCreated
            RemoveHandler group.SunblindRotationValue.Value.ValueCreated, AddressOf OnSunblindRotationValueHolderValueCreated
            RemoveHandler group.SunblindRotationFeedbackValue.Value.ValueCreated, AddressOf OnSunblindRotationFeedbackValueHolderValueCreated
        End Sub

        ''' <summary>
        ''' A newly created numeric value the user can configure gets SupportNullValue from
        ''' SupportAutoMode; the TryCast filters out every other value type.
        ''' </summary>
        Protected Overridable Sub OnSunblindTranslationValueHolderValueCreated(sender As Object, e As SmartSenseValueEventArgs)
            Dim cf = TryCast(e.Value, SmartSenseNumericValue)
            If cf IsNot Nothing AndAlso _
               cf.IsConfigurableByUser Then
                UpdateValueSupportNullValue(cf)
            End If
        End Sub

        ''' <summary>
        ''' Rotation values get both the null support and an angle range. Under ByGroup the owning
        ''' group is found through NearestOwner and its mode decides the range; if no group is
        ''' found, Translation mode is used.
        ''' </summary>
        Protected Overridable Sub OnSunblindRotationValueHolderValueCreated(sender As Object, e As SmartSenseValueEventArgs)
            Dim cf = TryCast(e.Value, SmartSenseNumericValue)
            If cf IsNot Nothing AndAlso _
               cf.IsConfigurableByUser Then
                UpdateValueSupportNullValue(cf)

                If SunblindMode.Value = SmartSenseSunblindMode.ByGroup Then
                    Dim valueHolder = TryCast(sender, SmartSenseValueHolder)
                    Dim group = If(valueHolder Is Nothing, Nothing, valueHolder.NearestOwner(Of SmartSenseSunblindGroup))
                    Dim mode = If(group Is Nothing, SmartSenseSunblindMode.Translation, group.SunblindMode.Value)
                    UpdateValueRange(cf, mode)
                Else
                    UpdateValueRange(cf, SunblindMode.Value)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Same range logic as the rotation handler, but SupportNullValue is not changed for
        ''' feedback values.
        ''' </summary>
        Protected Overridable Sub OnSunblindRotationFeedbackValueHolderValueCreated(sender As Object, e As SmartSenseValueEventArgs)
            Dim cf = TryCast(e.Value, SmartSenseNumericValue)
            If cf IsNot Nothing AndAlso _
               cf.IsConfigurableByUser Then
                If SunblindMode.Value = SmartSenseSunblindMode.ByGroup Then
                    Dim valueHolder = TryCast(sender, SmartSenseValueHolder)
                    Dim group = If(valueHolder Is Nothing, Nothing, valueHolder.NearestOwner(Of SmartSenseSunblindGroup))
                    Dim mode = If(group Is Nothing, SmartSenseSunblindMode.Translation, group.SunblindMode.Value)
                    UpdateValueRange(cf, mode)
                Else
                    UpdateValueRange(cf, SunblindMode.Value)
                End If
            End If
        End Sub

#End Region

#Region "Attributes Management"

        ''' <summary>
        ''' The base attributes are updated first, then the sunblind operational states.
        ''' </summary>
        Protected Overrides Sub UpdateConfigurationAttributes()
            MyBase.UpdateConfigurationAttributes()

            UpdateOperationalStates()
        End Sub

        Private Sub UpdateOperationalStates()
            UpdateSunblindGroupsOperationalState()
        End Sub

        ''' <summary>
        ''' For each group, recomputes whether its mode field, its translation holders and its
        ''' rotation holders are operational.
        ''' </summary>
        Private Sub UpdateSunblindGroupsOperationalState()
            If SunblindGroups Is Nothing Then
                Return
            End If

            For Each group In SunblindGroups.Value
                UpdateSunblindGroupSunblindModeOperationalState(group)
                UpdateSunblindGroupSunblindTranslationValuesOperationalState(group)
                UpdateSunblindGroupSunblindRotationValuesOperationalState(group)
            Next
        End Sub

        ''' <summary>
        ''' A group's own mode field is operational only when the definition is ByGroup. Under a
        ''' concrete definition mode, that mode is copied into the groups, so the group field is
        ''' shown disabled.
        ''' </summary>
        Private Sub UpdateSunblindGroupSunblindModeOperationalState(group As SmartSenseSunblindGroup)
            If group Is Nothing OrElse group.SunblindMode Is Nothing Then
                Return
            End If

            If SunblindMode.Value = SmartSenseSunblindMode.ByGroup Then
                group.SunblindMode.AddAttribute(New OperationalAttribute(True))
            Else
                group.SunblindMode.AddAttribute(New OperationalAttribute(False, PropertyOperationState.Disabled))
            End If
        End Sub

        Private Sub UpdateSunblindGroupSunblindTranslationValuesOperationalState(group As SmartSenseSunblindGroup)
            ' If the group or any property read below is Nothing, the method returns without
            ' touching the attributes.
            If group Is Nothing OrElse group.SunblindMode Is Nothing OrElse _
               group.SunblindTranslationValue Is Nothing OrElse group.SunblindTranslationFeedbackValue Is Nothing Then
                Return
            End If

            ' Translation is available for every concrete definition mode, and under ByGroup when
            ' the group's mode is Translation or either rotation mode. A group still set to
            ' ByGroup under a ByGroup definition gets its translation holders disabled.
            Dim isSupported = False

            Select Case True
                Case SunblindMode.Value = SmartSenseSunblindMode.Translation
                    isSupported = True
                Case SunblindMode.Value = SmartSenseSunblindMode.TranslationRotation90
                    isSupported = True
                Case SunblindMode.Value = SmartSenseSunblindMode.TranslationRotation180
                    isSupported = True
                Case SunblindMode.Value = SmartSenseSunblindMode.ByGroup AndAlso group.SunblindMode.Value = SmartSenseSunblindMode.Translation
                    isSupported = True
                Case SunblindMode.Value = SmartSenseSunblindMode.ByGroup AndAlso group.SunblindMode.Value = SmartSenseSunblindMode.TranslationRotation90
                    isSupported = True
                Case SunblindMode.Value = SmartSenseSunblindMode.ByGroup AndAlso group.SunblindMode.Value = SmartSenseSunblindMode.TranslationRotation180
                    isSupported = True
            End Select

            ' The operational attribute goes onto each holder's ReferenceIndexProperty, the same
            ' property that receives the display name.
            If isSupported Then
                group.SunblindTranslationValue.Value.ReferenceIndexProperty.AddAttribute(New OperationalAttribute(True))
                group.SunblindTranslationFeedbackValue.Value.ReferenceIndexProperty.AddAttribute(New OperationalAttribute(True))
            Else
                group.SunblindTranslationValue.Value.ReferenceIndexProperty.AddAttribute(New OperationalAttribute(False, PropertyOperationState.Disabled))
                group.SunblindTranslationFeedbackValue.Value.ReferenceIndexProperty.AddAttribute(New OperationalAttribute(False, PropertyOperationState.Disabled))
            End If
        End Sub

        Private Sub UpdateSunblindGroupSunblindRotationValuesOperationalState(group As SmartSenseSunblindGroup)
            If group Is Nothing OrElse group.SunblindMode Is Nothing OrElse _
               group.SunblindRotationValue Is Nothing OrElse group.SunblindRotationFeedbackValue Is Nothing Then
                Return
            End If

            ' Rotation needs TranslationRotation90 or TranslationRotation180, either on the
            ' definition or, under ByGroup, on the group; Translation alone disables both rotation
            ' holders.
            Dim isSupported = False

            Select Case True
                Case SunblindMode.Value = SmartSenseSunblindMode.TranslationRotation90
                    isSupported = True
                Case SunblindMode.Value = SmartSenseSunblindMode.TranslationRotation180
                    isSupported = True
                Case SunblindMode.Value = SmartSenseSunblindMode.ByGroup AndAlso group.SunblindMode.Value = SmartSenseSunblindMode.TranslationRotation90
                    isSupported = True
                Case SunblindMode.Value = SmartSenseSunblindMode.ByGroup AndAlso group.SunblindMode.Value = SmartSenseSunblindMode.TranslationRotation180
                    isSupported = True
            End Select

            If isSupported Then
                group.SunblindRotationValue.Value.ReferenceIndexProperty.AddAttribute(New OperationalAttribute(True))
                group.SunblindRotationFeedbackValue.Value.ReferenceIndexProperty.AddAttribute(New OperationalAttribute(True))
            Else
                group.SunblindRotationValue.Value.ReferenceIndexProperty.AddAttribute(New OperationalAttribute(False, PropertyOperationState.Disabled))
                group.SunblindRotationFeedbackValue.Value.ReferenceIndexProperty.AddAttribute(New OperationalAttribute(False, PropertyOperationState.Disabled))
            End If
        End Sub

#End Region

#Region "Sunblind Groups Values Management"

        ''' <summary>
        ''' Runs all four global assignments; it is called after any change that can alter
        ''' translation or rotation support, such as a mode change or a group being added or
        ''' removed.
        ''' </summary>
        Private Sub AssignGlobalSunblindsValues()
            AssignGlobalSunblindTranslationValue()
            AssignGlobalSunblindTranslationFeedbackValue()
            AssignGlobalSunblindRotationValue()
            AssignGlobalSunblindRotationFeedbackValue()
        End Sub

        ''' <summary>
        ''' Enables reference management exactly when translation is supported. Regardless of that
        ''' flag, a holder whose reference index is still -1 gets a new system global value, and any
        ''' other index is kept, so the value is created only while the index stays -1.
        ''' </summary>
        Private Sub AssignGlobalSunblindTranslationValue()
            GlobalSunblindTranslationValue.Value.ReferenceManagementEnabledProperty.Value = SupportSunblindTranslation()

            If GlobalSunblindTranslationValue.Value.ReferenceIndexProperty.Value <> -1 Then
                Return
            End If

            ' The factory creates the system global value and only its Index is stored; Save then
            ' commits the holder property.
            GlobalSunblindTranslationValue.Value.ReferenceIndexProperty.Value = ValueManager.Factory.CreateSystemGlobalSunblindTranslationValue().Index
            GlobalSunblindTranslationValue.Save()
        End Sub

        ''' <summary>
        ''' Same pattern as the translation holder, using the same translation support test.
        ''' </summary>
        Private Sub AssignGlobalSunblindTranslationFeedbackValue()
            GlobalSunblindTranslationFeedbackValue.Value.ReferenceManagementEnabledProperty.Value = SupportSunblindTranslation()

            If GlobalSunblindTranslationFeedbackValue.Value.ReferenceIndexProperty.Value <> -1 Then
                Return
            End If

            GlobalSunblindTranslationFeedbackValue.Value.ReferenceIndexProperty.Value = ValueManager.Factory.CreateSystemGlobalSunblindTranslationFeedbackValue().Index
            GlobalSunblindTranslationFeedbackValue.Save()
        End Sub

        ''' <summary>
        ''' Same pattern, but the enabled flag comes from SupportSunblindRotation, so adding or
        ''' removing a rotating group can flip it.
        ''' </summary>
        Private Sub AssignGlobalSunblindRotationValue()
            GlobalSunblindRotationValue.Value.ReferenceManagementEnabledProperty.Value = SupportSunblindRotation()

            If GlobalSunblindRotationValue.Value.ReferenceIndexProperty.Value <> -1 Then
                Return
            End If

            GlobalSunblindRotationValue.Value.ReferenceIndexProperty.Value = ValueManager.Factory.CreateSystemGlobalSunblindRotationValue().Index
            GlobalSunblindRotationValue.Save()
        End Sub

        ''' <summary>
        ''' Rotation feedback follows the rotation rule: enabled with SupportSunblindRotation, and
        ''' given a system global value while its index is -1.
        ''' </summary>
        Private Sub AssignGlobalSunblindRotationFeedbackValue()
            GlobalSunblindRotationFeedbackValue.Value.ReferenceManagementEnabledProperty.Value = SupportSunblindRotation()

            If GlobalSunblindRotationFeedbackValue.Value.ReferenceIndexProperty.Value <> -1 Then
                Return
            End If

            GlobalSunblindRotationFeedbackValue.Value.ReferenceIndexProperty.Value = ValueManager.Factory.CreateSystemGlobalSunblindRotationFeedbackValue().Index
            GlobalSunblindRotationFeedbackValue.Save()
        End Sub


        ''' <summary>
        ''' Runs the four per-holder assignments for each group; each assignment acts only when that
        ''' holder's reference-management flag changes.
        ''' </summary>
        Private Sub AssignSunblindGroupsValues()
            For Each group In SunblindGroups.Value
                AssignSunblindGroupSunblindTranslationValue(group)
                AssignSunblindGroupSunblindTranslationFeedbackValue(group)
                AssignSunblindGroupSunblindRotationValue(group)
                AssignSunblindGroupSunblindRotationFeedbackValue(group)
            Next
        End Sub

        ''' <summary>
        ''' Pattern shared by the four per-group assignments. Each records the holder's previous
        ''' reference-management flag and the index of the auto value registered for it, sets the
        ''' flag for the current mode, and acts only if the flag flipped. A switch to on with no
        ''' reference (-1) creates and registers an auto value named "&lt;group name&gt; &lt;holder
        ''' name&gt;". Translation holders are always switched on.
        ''' </summary>
        Private Sub AssignSunblindGroupSunblindTranslationValue(group As SmartSenseSunblindGroup)
            Dim isAutoValueNeeded = True

            Dim autoValueNeeded = group.SunblindTranslationValue.Value.ReferenceManagementEnabledProperty.Value
            ' Read before the flag is written, so it reflects the registration as it stood on
            ' entry.
            Dim autoValueIndex = GetValueHolderAutoValueRegistrationInfosIndex(group.SunblindTranslationValue.Value)

            group.SunblindTranslationValue.Value.ReferenceManagementEnabledProperty.Value = True

            If autoValueNeeded <> group.SunblindTranslationValue.Value.ReferenceManagementEnabledProperty.Value Then
                Select Case group.SunblindTranslationValue.Value.ReferenceManagementEnabledProperty.Value
                    Case True
                        If isAutoValueNeeded AndAlso group.SunblindTranslationValue.Value.ReferenceIndexProperty.Value = -1 Then
                            CreateAndRegisterAutoValue(String.Format("{0} {1}", group.Name.Value, group.SunblindTranslationValue.Value.Name.Value), group.SunblindTranslationValue.Value)
                        End If
                    Case Else
                        If group.SunblindTranslationValue.Value.ReferenceIndexProperty.Value <> -1 AndAlso group.SunblindTranslationValue.Value.ReferenceIndexProperty.Value = autoValueIndex Then
                            group.SunblindTranslationValue.Value.ReferenceIndexProperty.Value = -1
                            group.SunblindTranslationValue.Save()
                        End If
                End Select
            End If
        End Sub

        ''' <summary>
        ''' Translation feedback follows the same rule as the translation value: it is always
        ''' enabled, and an auto value is created the first time it is switched on without a
        ''' reference.
        ''' </summary>
        Private Sub AssignSunblindGroupSunblindTranslationFeedbackValue(group As SmartSenseSunblindGroup)
            Dim isAutoValueNeeded = True

            Dim autoValueNeeded = group.SunblindTranslationFeedbackValue.Value.ReferenceManagementEnabledProperty.Value
            Dim autoValueIndex = GetValueHolderAutoValueRegistrationInfosIndex(group.SunblindTranslationFeedbackValue.Value)

            group.SunblindTranslationFeedbackValue.Value.ReferenceManagementEnabledProperty.Value = True

            If autoValueNeeded <> group.SunblindTranslationFeedbackValue.Value.ReferenceManagementEnabledProperty.Value Then
                Select Case group.SunblindTranslationFeedbackValue.Value.ReferenceManagementEnabledProperty.Value
                    Case True
                        If isAutoValueNeeded AndAlso group.SunblindTranslationFeedbackValue.Value.ReferenceIndexProperty.Value = -1 Then
                            CreateAndRegisterAutoValue(String.Format("{0} {1}", group.Name.Value, group.SunblindTranslationFeedbackValue.Value.Name.Value), group.SunblindTranslationFeedbackValue.Value)
                        End If
                    Case Else
                        If group.SunblindTranslationFeedbackValue.Value.ReferenceIndexProperty.Value <> -1 AndAlso group.SunblindTranslationFeedbackValue.Value.ReferenceIndexProperty.Value = autoValueIndex Then
                            group.SunblindTranslationFeedbackValue.Value.ReferenceIndexProperty.Value = -1
                            group.SunblindTranslationFeedbackValue.Save()
                        End If
                End Select
            End If
        End Sub

        ''' <summary>
        ''' Rotation is disabled when the effective mode is Translation (the definition's, or the
        ''' group's under ByGroup) or when both the definition and the group are ByGroup; every
        ''' other combination enables it.
        ''' </summary>
        Private Sub AssignSunblindGroupSunblindRotationValue(group As SmartSenseSunblindGroup)
            Dim isAutoValueNeeded = True

            Dim autoValueNeeded = group.SunblindRotationValue.Value.ReferenceManagementEnabledProperty.Value
            Dim autoValueIndex = GetValueHolderAutoValueRegistrationInfosIndex(group.SunblindRotationValue.Value)

            Select Case True
                Case SunblindMode.Value = SmartSenseSunblindMode.Translation
                    group.SunblindRotationValue.Value.ReferenceManagementEnabledProperty.Value = False
                Case SunblindMode.Value = SmartSenseSunblindMode.ByGroup AndAlso group.SunblindMode.Value = SmartSenseSunblindMode.Translation
                    group.SunblindRotationValue.Value.ReferenceManagementEnabledProperty.Value = False
                Case SunblindMode.Value = SmartSenseSunblindMode.ByGroup AndAlso group.SunblindMode.Value = SmartSenseSunblindMode.ByGroup
                    group.SunblindRotationValue.Value.ReferenceManagementEnabledProperty.Value = False
                Case Else
                    group.SunblindRotationValue.Value.ReferenceManagementEnabledProperty.Value = True
            End Select


            ' Only a flip of the flag does anything. Example: the definition mode moves from
            ' TranslationRotation90 to Translation, so the flag goes from True to False. The
            ' reference is then reset to -1 and saved, but only when it still equals the auto
            ' value registered for this holder, so a value the user picked stays referenced.
            If autoValueNeeded <> group.SunblindRotationValue.Value.ReferenceManagementEnabledProperty.Value Then
                Select Case group.SunblindRotationValue.Value.ReferenceManagementEnabledProperty.Value
                    Case True
                        If isAutoValueNeeded AndAlso group.SunblindRotationValue.Value.ReferenceIndexProperty.Value = -1 Then
                            CreateAndRegisterAutoValue(String.Format("{0} {1}", group.Name.Value, group.SunblindRotationValue.Value.Name.Value), group.SunblindRotationValue.Value)
                        End If
                    Case Else
                        If group.SunblindRotationValue.Value.ReferenceIndexProperty.Value <> -1 AndAlso group.SunblindRotationValue.Value.ReferenceIndexProperty.Value = autoValueIndex Then
                            group.SunblindRotationValue.Value.ReferenceIndexProperty.Value = -1
                            group.SunblindRotationValue.Save()
                        End If
                End Select
            End If
        End Sub

        ''' <summary>
        ''' Same enabling rule as the rotation value, applied to the rotation feedback holder.
        ''' </summary>
        Private Sub AssignSunblindGroupSunblindRotationFeedbackValue(group As SmartSenseSunblindGroup)
            Dim isAutoValueNeeded = True

            Dim autoValueNeeded = group.SunblindRotationFeedbackValue.Value.ReferenceManagementEnabledProperty.Value
            Dim autoValueIndex = GetValueHolderAutoValueRegistrationInfosIndex(group.SunblindRotationFeedbackValue.Value)

            Select Case True
                Case SunblindMode.Value = SmartSenseSunblindMode.Translation
                    group.SunblindRotationFeedbackValue.Value.ReferenceManagementEnabledProperty.Value = False
                Case SunblindMode.Value = SmartSenseSunblindMode.ByGroup AndAlso group.SunblindMode.Value = SmartSenseSunblindMode.Translation
                    group.SunblindRotationFeedbackValue.Value.ReferenceManagementEnabledProperty.Value = False
                Case SunblindMode.Value = SmartSenseSunblindMode.ByGroup AndAlso group.SunblindMode.Value = SmartSenseSunblindMode.ByGroup
                    group.SunblindRotationFeedbackValue.Value.ReferenceManagementEnabledProperty.Value = False
                Case Else
                    group.SunblindRotationFeedbackValue.Value.ReferenceManagementEnabledProperty.Value = True
            End Select

            ' A flip from False to True with no reference creates and registers an auto value
            ' named "<group name> <holder name>"; a flip from True to False clears only the
            ' registered auto value.
            If autoValueNeeded <> group.SunblindRotationFeedbackValue.Value.ReferenceManagementEnabledProperty.Value Then
                Select Case group.SunblindRotationFeedbackValue.Value.ReferenceManagementEnabledProperty.Value
                    Case True
                        If isAutoValueNeeded AndAlso group.SunblindRotationFeedbackValue.Value.ReferenceIndexProperty.Value = -1 Then
                            CreateAndRegisterAutoValue(String.Format("{0} {1}", group.Name.Value, group.SunblindRotationFeedbackValue.Value.Name.Value), group.SunblindRotationFeedbackValue.Value)
                        End If
                    Case Else
                        If group.SunblindRotationFeedbackValue.Value.ReferenceIndexProperty.Value <> -1 AndAlso group.SunblindRotationFeedbackValue.Value.ReferenceIndexProperty.Value = autoValueIndex Then
                            group.SunblindRotationFeedbackValue.Value.ReferenceIndexProperty.Value = -1
                            group.SunblindRotationFeedbackValue.Save()
                        End If
                End Select
            End If
        End Sub

#End Region

#Region "Cancel Changes Management"

        ''' <summary>
        ''' Gets the value holder values for all the sunblind groups.
        ''' </summary>
        Protected Overrides Function GetGroupsValueHolderValues() As Dictionary(Of SmartSenseEntityValueHolder, SmartSenseValue)
            ' Snapshot mapping every SmartSenseEntityValueHolder found on every group to the value
            ' it currently yields. Dictionary.Add throws on a duplicate key, so each holder must
            ' appear only once across all groups.
            Dim values As Dictionary(Of SmartSenseEntityValueHolder, SmartSenseValue) = New Dictionary(Of SmartSenseEntityValueHolder, SmartSenseValue)

            For Each group In SunblindGroups.Value
                Dim props = ObjectPropertyContainerHelper.GetContainerPropertiesOfValueType(group, GetType(SmartSenseEntityValueHolder), True)
                For Each prop In props
                    ' Stores the value object each holder yields at this moment; Cancel compares
                    ' two such snapshots by reference.
                    values.Add(prop.Value, DirectCast(prop.Value, SmartSenseEntityValueHolder).GetValue())
                Next
            Next

            Return values
        End Function

        ''' <summary>
        ''' Cancels the property changes.
        ''' </summary>
        Public Overrides Sub Cancel()
            'Note: auto-values management must be ignored with the auto cancel mecanism.
            '      We need to set a flag allowing the ignore of auto-values events
            '      that are moved in that regtion to avoid merging bugs.
            m_Cancelling = True

            Try
                ' Taken before the base cancel, so holders and values that the cancel removes or
                ' replaces can be detected afterwards.
                Dim previousValues = GetGroupsValueHolderValues()

                'Cancel the definition
                MyBase.Cancel()

                ' Taken after the cancel: keys missing here are holders that no longer appear, and
                ' keys found only here are holders that appear after the cancel.
                Dim currentValues = GetGroupsValueHolderValues()

                'Handle removed values
                For Each previousVal In previousValues
                    Dim valueHolder As SmartSenseEntityValueHolder = previousVal.Key
                    ' A holder that disappeared has its old value removed and unregistered only
                    ' when that value is the holder's registered auto value. Values the user
                    ' chose, Nothing values and holders still present are skipped.
                    If valueHolder Is Nothing OrElse currentValues.ContainsKey(valueHolder) OrElse previousVal.Value Is Nothing OrElse GetValueHolderAutoValueRegistrationInfosIndex(valueHolder) <> previousVal.Value.Index Then
                        Continue For
                    End If

                    TryRemoveAndUnregisterAutoValue(previousVal.Value.Index, valueHolder)
                Next

                'Handle added/changed values
                For Each currentVal In currentValues
                    Dim valueHolder As SmartSenseEntityValueHolder = currentVal.Key
                    If valueHolder Is Nothing Then
                        Continue For
                    End If

                    ' A holder that appears only after the cancel, with reference management on
                    ' but no value, gets a new auto value. It is named "<group name> <holder
                    ' name>" when it sits inside a group, and by its own name otherwise.
                    If Not previousValues.ContainsKey(valueHolder) Then
                        If valueHolder.ReferenceManagementEnabledProperty.Value AndAlso valueHolder.GetValue() Is Nothing Then
                            Dim group = valueHolder.NearestOwner(Of SmartSenseSunblindGroup)()
                            Dim valueName As String = If(group Is Nothing, valueHolder.Name.Value, String.Format("{0} {1}", group.Name.Value, valueHolder.Name.Value))
                            CreateAndRegisterAutoValue(valueName, valueHolder)
                        End If
                        Continue For
                    End If

                    ' The same value object before and after means the cancel did not touch this
                    ' holder.
                    If currentVal.Value Is previousValues(valueHolder) Then
                        Continue For
                    End If

                    ' For a changed holder with reference management on, a new auto value is
                    ' created if it now has no value, and an existing value is kept.
                    If valueHolder.ReferenceManagementEnabledProperty.Value Then
                        If valueHolder.GetValue() IsNot Nothing Then
                            Continue For
                        End If

                        Dim group = valueHolder.NearestOwner(Of SmartSenseSunblindGroup)()
                        Dim valueName As String = If(group Is Nothing, valueHolder.Name.Value, String.Format("{0} {1}", group.Name.Value, valueHolder.Name.Value))
                        CreateAndRegisterAutoValue(valueName, valueHolder)
                    Else
                        ' For a changed holder with reference management off, its previous value
                        ' is dropped only if it was this holder's registered auto value.
                        If previousValues(valueHolder) Is Nothing OrElse GetValueHolderAutoValueRegistrationInfosIndex(valueHolder) <> previousValues(valueHolder).Index Then
                            Continue For
                        End If

                        TryRemoveAndUnregisterAutoValue(previousValues(valueHolder).Index, valueHolder)
                    End If
                Next
            Finally
                ' Cleared in Finally, so a failing cancel does not leave OnValueUserRemoved
                ' silenced.
                m_Cancelling = False
            End Try
        End Sub

        ''' <summary>
        ''' Indicates if the cancel process is launched.
        ''' </summary>
        Protected Overridable Function IsCancelling() As Boolean
            ' Overridable, so subclasses can widen what counts as cancelling; OnValueUserRemoved
            ' reads this method rather than the field.
            Return m_Cancelling
        End Function

        ''' <summary>
        ''' Handles the auto-value removed event.
        ''' </summary>
        Protected Overrides Sub OnValueUserRemoved(sender As Object, e As SmartSenseValueUserRemovedEventArgs)
            ' Base handling always runs; the auto-value clean-up below is skipped while Cancel is
            ' in progress.
            MyBase.OnValueUserRemoved(sender, e)

            If IsCancelling() Then
                Return
            End If

            Dim valueHolder As SmartSenseEntityValueHolder = TryCast(e.User, SmartSenseEntityValueHolder)
            ' The value is removed and unregistered only when the holder that stopped using it is
            ' the one it was auto-created for, that is, when the registered index equals the
            ' removed value's index. Example: a holder whose registered auto value has index 12
            ' drops value 12, so value 12 goes; if it drops value 7 instead, nothing is removed.
            If valueHolder Is Nothing OrElse GetValueHolderAutoValueRegistrationInfosIndex(valueHolder) <> e.Value.Index Then
                Return
            End If

            TryRemoveAndUnregisterAutoValue(e.Value.Index, valueHolder)
        End Sub

#End Region

#Region "Custom Enum Properties"

        ''' <summary>
        ''' Provider named by the CustomEnumProvider attribute on SunblindMode. It lists ByGroup,
        ''' Translation, TranslationRotation90 and TranslationRotation180, each as its integer value
        ''' with the description that EnumTools reads from the enum member.
        ''' </summary>
        Protected Function OnQuerySunblindMode() As List(Of PropertyEnumMember)
            Dim values = New List(Of PropertyEnumMember)

            values.Add(New PropertyEnumMember(CInt(SmartSenseSunblindMode.ByGroup), EnumTools.GetEnumMemberDescription(GetType(SmartSenseSunblindMode), SmartSenseSunblindMode.ByGroup)))
            values.Add(New PropertyEnumMember(CInt(SmartSenseSunblindMode.Translation), EnumTools.GetEnumMemberDescription(GetType(SmartSenseSunblindMode), SmartSenseSunblindMode.Translation)))
            values.Add(New PropertyEnumMember(CInt(SmartSenseSunblindMode.TranslationRotation90), EnumTools.GetEnumMemberDescription(GetType(SmartSenseSunblindMode), SmartSenseSunblindMode.TranslationRotation90)))
            values.Add(New PropertyEnumMember(CInt(SmartSenseSunblindMode.TranslationRotation180), EnumTools.GetEnumMemberDescription(GetType(SmartSenseSunblindMode), SmartSenseSunblindMode.TranslationRotation180)))

            Return values
        End Function

#End Region

#End Region

    End Class

End Namespace
