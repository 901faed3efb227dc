' Defines SmartSense configuration components: relative and absolute limit sets, an abstract unit
' base, a component and a collection that pass an owning entity down to their contents, a small
' registration record, and an XML writer for enumeration values. The limit classes register their
' properties in InitializeProperties and then derive each property's Operational attribute, plus
' the dynamic holder's reference-management flag, from the enable flags and the limit types. That
' derivation runs again after deserialization and whenever an enable flag or a limit type changes.
' Ownership flows top down: SetOwningEntity stores the entity and pushes it to every ownable
' property value or collection item, while collection inserts and removals attach or detach items.
' The enumeration writer changes only how the Enumeration property is written, using a name or key
' when CRC data is being computed and an index otherwise.
Imports System.ComponentModel
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Serialization
Imports Braretix.Shared.Xml

Namespace Configuration.IP.SmartSense

    ''' <summary>
    ''' A single limit governed by one Boolean enable flag. A type selector decides whether the
    ''' static Double or the dynamic holder's reference index is the visible, editable value.
    ''' </summary>
    <Serializable()>
    Public Class SmartSenseRelativeLimits
        Inherits SmartSenseLimits

        ''' <summary>
        ''' Hidden from XML output and from the operational view, so instances of this class are not
        ''' identified by name.
        ''' </summary>
        <XmlVisible(False), Operational(False, PropertyOperationState.Invisible)>
        Public Overrides ReadOnly Property Name As GenericProperty(Of String)
            Get
                Return MyBase.Name
            End Get
        End Property

        ''' <summary>
        ''' Serialized under the element name RelativeLimitEnable and defaults to False. Every
        ''' Update method reads this value to choose between an editable attribute and a read-only
        ''' attribute.
        ''' </summary>
        <DisplayName("Limit enabled"), Braretix.Shared.Properties.XmlElementName("RelativeLimitEnable"), ValueRepresentation(ValueRepresentation.Text), DefaultValue(False)>
        Public ReadOnly Property LimitEnable As GenericProperty(Of Boolean)
            Get
                Return CType(Me.Properties(NameOf(LimitEnable)), GenericProperty(Of Boolean))
            End Get
        End Property

        ''' <summary>
        ''' The declared read-only attribute only holds until UpdateLimitTypeAttributes runs. That
        ''' happens at the end of InitializeProperties, so the effective state follows LimitEnable.
        ''' </summary>
        <DisplayName("Limit type"), DefaultValue(SmartSenseLimitType.Static), MergeInParent(True), Operational(False, PropertyOperationState.[ReadOnly])>
        Public ReadOnly Property LimitType As GenericProperty(Of SmartSenseLimitType)
            Get
                Return CType(Me.Properties(NameOf(LimitType)), GenericProperty(Of SmartSenseLimitType))
            End Get
        End Property

        <DisplayName("Limit value (+/-)"), MergeInParent(True), Operational(False, PropertyOperationState.[ReadOnly])>
        Public ReadOnly Property LimitStaticValue As GenericProperty(Of Double)
            Get
                Return CType(Me.Properties(NameOf(LimitStaticValue)), GenericProperty(Of Double))
            End Get
        End Property

        ''' <summary>
        ''' The holder's ReferenceIndexProperty receives visibility attributes and its
        ''' ReferenceManagementEnabledProperty is switched on or off. Code here sets neither of
        ''' these on the property itself.
        ''' </summary>
        <MergeInParent(True)>
        Public ReadOnly Property LimitDynamicValue As GenericProperty(Of SmartSenseEntityValueHolder)
            Get
                Return CType(Me.Properties(NameOf(LimitDynamicValue)), GenericProperty(Of SmartSenseEntityValueHolder))
            End Get
        End Property

        Public Sub New()
            MyBase.New()
        End Sub
        Public Sub New(ByVal name As String)
            MyBase.New(name)
        End Sub

        Public Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' The base properties are registered first and the four limit properties after them.
        ''' UpdateConfigurationState must come after all four AddProperty calls because it reads
        ''' every one of them.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            Me.AddProperty(New GenericProperty(Of Boolean)(Me, NameOf(LimitEnable)))
            Me.AddProperty(New GenericProperty(Of SmartSenseLimitType)(Me, NameOf(LimitType)))
            Me.AddProperty(New GenericProperty(Of Double)(Me, NameOf(LimitStaticValue)))
            ' This is the only property given an initial value, because the update methods reach
            ' straight into LimitDynamicValue.Value for its ReferenceIndexProperty and
            ' ReferenceManagementEnabledProperty.
            Me.AddProperty(New GenericProperty(Of SmartSenseEntityValueHolder)(Me, NameOf(LimitDynamicValue), New SmartSenseEntityValueHolder("Limit", SmartSenseValueType.Numeric)))

            Me.UpdateConfigurationState()

            Me.Save()
        End Sub
        ''' <summary>
        ''' Rebuilds the derived attributes from the loaded values with ManualChange raised. The
        ''' Finally block lowers ManualChange and calls the base handler even if the update or Save
        ''' throws.
        ''' </summary>
        Protected Overrides Sub OnDeserializationProcessCompleted(ByVal context As DeserializationStreamingContext)
            Try
                Me.ManualChange = True
                Me.UpdateConfigurationState()
                Me.Save()
            Finally
                Me.ManualChange = False
                MyBase.OnDeserializationProcessCompleted(context)
            End Try
        End Sub
        ''' <summary>
        ''' Only changes whose root property is LimitEnable or LimitType trigger a refresh. Edits to
        ''' the static value or the dynamic holder fall through untouched. The base handler runs
        ''' whether or not ShouldHandleChange accepted the event.
        ''' </summary>
        Protected Overrides Sub OnPropertyChanged(ByVal e As PropertyValueChangedEventArgs)
            If Me.ShouldHandleChange(e) Then
                Try
                    ' Select Case True takes the first case whose condition is True. If neither
                    ' property matches, nothing is updated and ManualChange is still reset in
                    ' Finally.
                    Select Case True
                        Case e.RootEvent.Property Is Me.LimitEnable
                            Me.ManualChange = True
                            Me.UpdateConfigurationAfterLimitEnableChanged()

                        Case e.RootEvent.Property Is Me.LimitType
                            Me.ManualChange = True
                            Me.UpdateConfigurationAfterLimitTypeChanged()

                    End Select
                Finally
                    Me.ManualChange = False
                End Try
            End If

            MyBase.OnPropertyChanged(e)
        End Sub

        ''' <summary>
        ''' Full refresh used at construction and after deserialization. It runs the same three
        ''' steps as an enable change, because the enable flag feeds all three.
        ''' </summary>
        Protected Sub UpdateConfigurationState()
            Me.UpdateLimitTypeAttributes()
            Me.UpdateLimitValuesAttributes()
            Me.UpdateLimitDynamicValueState()
        End Sub
        Protected Sub UpdateConfigurationAfterLimitEnableChanged()
            Me.UpdateLimitTypeAttributes()
            Me.UpdateLimitValuesAttributes()
            Me.UpdateLimitDynamicValueState()
        End Sub

        ''' <summary>
        ''' A type change cannot affect whether the type itself is editable, which depends only on
        ''' LimitEnable. So UpdateLimitTypeAttributes is skipped here.
        ''' </summary>
        Protected Overridable Sub UpdateConfigurationAfterLimitTypeChanged()
            Me.UpdateLimitValuesAttributes()
            Me.UpdateLimitDynamicValueState()
        End Sub

        Protected Overridable Sub UpdateLimitTypeAttributes()
            Me.LimitType.AddAttribute(If(Me.LimitEnable.Value, New OperationalAttribute(True), New OperationalAttribute(False, PropertyOperationState.[ReadOnly])))
        End Sub
        ''' <summary>
        ''' Example: with LimitEnable True and type Dynamic, the static value is hidden and the
        ''' reference index is editable. With LimitEnable False and type Static, the static value
        ''' stays visible but read-only and the reference index is hidden. Any other type value
        ''' hides both.
        ''' </summary>
        Protected Overridable Sub UpdateLimitValuesAttributes()
            Select Case Me.LimitType.Value
                Case SmartSenseLimitType.Static
                    Me.LimitStaticValue.AddAttribute(If(Me.LimitEnable.Value, New OperationalAttribute(True), New OperationalAttribute(False, PropertyOperationState.[ReadOnly])))
                    Me.LimitDynamicValue.Value.ReferenceIndexProperty.AddAttribute(New OperationalAttribute(False, PropertyOperationState.Invisible))

                Case SmartSenseLimitType.Dynamic
                    Me.LimitStaticValue.AddAttribute(New OperationalAttribute(False, PropertyOperationState.Invisible))
                    Me.LimitDynamicValue.Value.ReferenceIndexProperty.AddAttribute(If(Me.LimitEnable.Value, New OperationalAttribute(True), New OperationalAttribute(False, PropertyOperationState.[ReadOnly])))

                Case Else
                    Me.LimitStaticValue.AddAttribute(New OperationalAttribute(False, PropertyOperationState.Invisible))
                    Me.LimitDynamicValue.Value.ReferenceIndexProperty.AddAttribute(New OperationalAttribute(False, PropertyOperationState.Invisible))

            End Select
        End Sub

        ''' <summary>
        ''' Reference management is on only when both conditions hold. For example, enabled with
        ''' type Static gives False, and disabled with type Dynamic also gives False.
        ''' </summary>
        Protected Overridable Sub UpdateLimitDynamicValueState()
            Me.LimitDynamicValue.Value.ReferenceManagementEnabledProperty.Value = (Me.LimitEnable.Value AndAlso Me.LimitType.Value = SmartSenseLimitType.Dynamic)
        End Sub

    End Class

    ''' <summary>
    ''' A pair of independent low and high limits whose enable flags are both held inside one
    ''' composite LimitEnable property. Each side has its own type, static value and dynamic holder,
    ''' and the same rules as the relative limit apply per side.
    ''' </summary>
    <Serializable()>
    Public Class SmartSenseAbsoluteLimits
        Inherits SmartSenseLimits

        <XmlVisible(False), Operational(False, PropertyOperationState.Invisible)>
        Public Overrides ReadOnly Property Name As GenericProperty(Of String)
            Get
                Return MyBase.Name
            End Get
        End Property

        ''' <summary>
        ''' The value is a BacnetIPLimitsProperty whose LowLimit and HighLimit members carry the two
        ''' Boolean flags. The low methods read LowLimit and the high methods read HighLimit.
        ''' </summary>
        <DisplayName("Limits enabled"), Braretix.Shared.Properties.XmlElementName("LimitEnable"), GroupProperties(True)>
        Public ReadOnly Property LimitEnable As GenericProperty(Of BacnetIPLimitsProperty)
            Get
                Return CType(Me.Properties(NameOf(LimitEnable)), GenericProperty(Of BacnetIPLimitsProperty))
            End Get
        End Property

#Region "LOW LIMIT"
        <DisplayName("Low limit type"), DefaultValue(SmartSenseLimitType.Static), MergeInParent(True), Operational(False, PropertyOperationState.[ReadOnly])>
        Public ReadOnly Property LowLimitType As GenericProperty(Of SmartSenseLimitType)
            Get
                Return CType(Me.Properties(NameOf(LowLimitType)), GenericProperty(Of SmartSenseLimitType))
            End Get
        End Property

        <DisplayName("Low limit value"), MergeInParent(True), Operational(False, PropertyOperationState.[ReadOnly])>
        Public ReadOnly Property LowLimitStaticValue As GenericProperty(Of Double)
            Get
                Return CType(Me.Properties(NameOf(LowLimitStaticValue)), GenericProperty(Of Double))
            End Get
        End Property

        <MergeInParent(True)>
        Public ReadOnly Property LowLimitDynamicValue As GenericProperty(Of SmartSenseEntityValueHolder)
            Get
                Return CType(Me.Properties(NameOf(LowLimitDynamicValue)), GenericProperty(Of SmartSenseEntityValueHolder))
            End Get
        End Property
#End Region

#Region "HIGH LIMIT"
        <DisplayName("High limit type"), DefaultValue(SmartSenseLimitType.Static), MergeInParent(True), Operational(False, PropertyOperationState.[ReadOnly])>
        Public ReadOnly Property HighLimitType As GenericProperty(Of SmartSenseLimitType)
            Get
                Return CType(Me.Properties(NameOf(HighLimitType)), GenericProperty(Of SmartSenseLimitType))
            End Get
        End Property

        <DisplayName("High limit value"), MergeInParent(True), Operational(False, PropertyOperationState.[ReadOnly])>
        Public ReadOnly Property HighLimitStaticValue As GenericProperty(Of Double)
            Get
                Return CType(Me.Properties(NameOf(HighLimitStaticValue)), GenericProperty(Of Double))
            End Get
        End Property

        <MergeInParent(True)>
        Public ReadOnly Property HighLimitDynamicValue As GenericProperty(Of SmartSenseEntityValueHolder)
            Get
                Return CType(Me.Properties(NameOf(HighLimitDynamicValue)), GenericProperty(Of SmartSenseEntityValueHolder))
            End Get
        End Property
#End Region

        Public Sub New()
            MyBase.New()
        End Sub
        Public Sub New(ByVal name As String)
            MyBase.New(name)
        End Sub

        Public Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            ' LimitEnable is given a fresh BacnetIPLimitsProperty so the update methods can read
            ' LimitEnable.Value.LowLimit and HighLimit without a prior assignment.
            Me.AddProperty(New GenericProperty(Of BacnetIPLimitsProperty)(Me, NameOf(LimitEnable), New BacnetIPLimitsProperty()))

            ' LOW LIMIT
            Me.AddProperty(New GenericProperty(Of SmartSenseLimitType)(Me, NameOf(LowLimitType)))
            Me.AddProperty(New GenericProperty(Of Double)(Me, NameOf(LowLimitStaticValue)))
            ' Like the high holder below, this one starts with its own
            ' SmartSenseEntityValueHolder, which the low update methods dereference.
            Me.AddProperty(New GenericProperty(Of SmartSenseEntityValueHolder)(Me, NameOf(LowLimitDynamicValue), New SmartSenseEntityValueHolder("Low Limit", SmartSenseValueType.Numeric)))

            ' HIGH LIMIT
            Me.AddProperty(New GenericProperty(Of SmartSenseLimitType)(Me, NameOf(HighLimitType)))
            Me.AddProperty(New GenericProperty(Of Double)(Me, NameOf(HighLimitStaticValue)))
            Me.AddProperty(New GenericProperty(Of SmartSenseEntityValueHolder)(Me, NameOf(HighLimitDynamicValue), New SmartSenseEntityValueHolder("High Limit", SmartSenseValueType.Numeric)))

            ' Runs only after all seven limit properties are registered, because it reads all of
            ' them.
            Me.UpdateConfigurationState()
            Me.Save()
        End Sub
        ''' <summary>
        ''' Same pattern as the relative limits: recompute both sides with ManualChange raised, then
        ''' reset it and call the base handler in Finally.
        ''' </summary>
        Protected Overrides Sub OnDeserializationProcessCompleted(ByVal context As DeserializationStreamingContext)
            Try
                Me.ManualChange = True
                Me.UpdateConfigurationState()
                Me.Save()
            Finally
                Me.ManualChange = False
                MyBase.OnDeserializationProcessCompleted(context)
            End Try
        End Sub
        ''' <summary>
        ''' A flag toggle arrives as a change on LimitEnable whose root is the nested LowLimit or
        ''' HighLimit property. Both references are checked so that each toggle refreshes only its
        ''' own side. Type changes are matched by root alone.
        ''' </summary>
        Protected Overrides Sub OnPropertyChanged(ByVal e As PropertyValueChangedEventArgs)
            If Me.ShouldHandleChange(e) Then
                Try
                    Select Case True
                        Case e.Property Is Me.LimitEnable AndAlso e.RootEvent.Property Is Me.LimitEnable.Value.LowLimit
                            Me.ManualChange = True
                            Me.UpdateConfigurationAfterLowLimitEnableChanged()

                        Case e.Property Is Me.LimitEnable AndAlso e.RootEvent.Property Is Me.LimitEnable.Value.HighLimit
                            Me.ManualChange = True
                            Me.UpdateConfigurationAfterHighLimitEnableChanged()

                        Case e.RootEvent.Property Is Me.LowLimitType
                            Me.ManualChange = True
                            Me.UpdateConfigurationAfterLowLimitTypeChanged()

                        Case e.RootEvent.Property Is Me.HighLimitType
                            Me.ManualChange = True
                            Me.UpdateConfigurationAfterHighLimitTypeChanged()

                    End Select
                Finally
                    Me.ManualChange = False
                End Try
            End If

            MyBase.OnPropertyChanged(e)
        End Sub

        ''' <summary>
        ''' Refreshes the high side and then the low side. Neither side reads the other's
        ''' properties, so each half stands on its own.
        ''' </summary>
        Protected Sub UpdateConfigurationState()
            Me.UpdateHighLimitTypeAttributes()
            Me.UpdateHighLimitValuesAttributes()
            Me.UpdateHighLimitDynamicValueState()
            Me.UpdateLowLimitTypeAttributes()
            Me.UpdateLowLimitValuesAttributes()
            Me.UpdateLowLimitDynamicValueState()
        End Sub
        ''' <summary>
        ''' Refreshes only the low side; the high side's attributes are left as they were.
        ''' </summary>
        Protected Sub UpdateConfigurationAfterLowLimitEnableChanged()
            Me.UpdateLowLimitTypeAttributes()
            Me.UpdateLowLimitValuesAttributes()
            Me.UpdateLowLimitDynamicValueState()
        End Sub
        Protected Sub UpdateConfigurationAfterHighLimitEnableChanged()
            Me.UpdateHighLimitTypeAttributes()
            Me.UpdateHighLimitValuesAttributes()
            Me.UpdateHighLimitDynamicValueState()
        End Sub

        ''' <summary>
        ''' As with the relative limit, the type's own editability depends only on its enable flag,
        ''' so only the value attributes and the management flag are recomputed.
        ''' </summary>
        Protected Overridable Sub UpdateConfigurationAfterLowLimitTypeChanged()
            Me.UpdateLowLimitValuesAttributes()
            Me.UpdateLowLimitDynamicValueState()
        End Sub

        Protected Overridable Sub UpdateConfigurationAfterHighLimitTypeChanged()
            Me.UpdateHighLimitValuesAttributes()
            Me.UpdateHighLimitDynamicValueState()
        End Sub

        ''' <summary>
        ''' The low limit type can be edited only while the low enable flag is True; otherwise it is
        ''' read-only.
        ''' </summary>
        Protected Overridable Sub UpdateLowLimitTypeAttributes()
            Me.LowLimitType.AddAttribute(If(Me.LimitEnable.Value.LowLimit.Value, New OperationalAttribute(True), New OperationalAttribute(False, PropertyOperationState.[ReadOnly])))
        End Sub
        ''' <summary>
        ''' Same table as the relative limit, keyed on the low flag. For example, low disabled with
        ''' type Dynamic keeps the reference index visible but read-only and hides the static value.
        ''' </summary>
        Protected Overridable Sub UpdateLowLimitValuesAttributes()
            Select Case Me.LowLimitType.Value
                Case SmartSenseLimitType.Static
                    Me.LowLimitStaticValue.AddAttribute(If(Me.LimitEnable.Value.LowLimit.Value, New OperationalAttribute(True), New OperationalAttribute(False, PropertyOperationState.[ReadOnly])))
                    Me.LowLimitDynamicValue.Value.ReferenceIndexProperty.AddAttribute(New OperationalAttribute(False, PropertyOperationState.Invisible))

                Case SmartSenseLimitType.Dynamic
                    Me.LowLimitStaticValue.AddAttribute(New OperationalAttribute(False, PropertyOperationState.Invisible))
                    Me.LowLimitDynamicValue.Value.ReferenceIndexProperty.AddAttribute(If(Me.LimitEnable.Value.LowLimit.Value, New OperationalAttribute(True), New OperationalAttribute(False, PropertyOperationState.[ReadOnly])))

                Case Else
                    Me.LowLimitStaticValue.AddAttribute(New OperationalAttribute(False, PropertyOperationState.Invisible))
                    Me.LowLimitDynamicValue.Value.ReferenceIndexProperty.AddAttribute(New OperationalAttribute(False, PropertyOperationState.Invisible))

            End Select
        End Sub

        ''' <summary>
        ''' Mirrors UpdateLowLimitTypeAttributes, but for the high side.
        ''' </summary>
        Protected Overridable Sub UpdateHighLimitTypeAttributes()
            Me.HighLimitType.AddAttribute(If(Me.LimitEnable.Value.HighLimit.Value, New OperationalAttribute(True), New OperationalAttribute(False, PropertyOperationState.[ReadOnly])))
        End Sub
        ''' <summary>
        ''' Mirrors UpdateLowLimitValuesAttributes, using the high flag, the high type and the high
        ''' properties.
        ''' </summary>
        Protected Overridable Sub UpdateHighLimitValuesAttributes()
            Select Case Me.HighLimitType.Value
                Case SmartSenseLimitType.Static
                    Me.HighLimitStaticValue.AddAttribute(If(Me.LimitEnable.Value.HighLimit.Value, New OperationalAttribute(True), New OperationalAttribute(False, PropertyOperationState.[ReadOnly])))
                    Me.HighLimitDynamicValue.Value.ReferenceIndexProperty.AddAttribute(New OperationalAttribute(False, PropertyOperationState.Invisible))

                Case SmartSenseLimitType.Dynamic
                    Me.HighLimitStaticValue.AddAttribute(New OperationalAttribute(False, PropertyOperationState.Invisible))
                    Me.HighLimitDynamicValue.Value.ReferenceIndexProperty.AddAttribute(If(Me.LimitEnable.Value.HighLimit.Value, New OperationalAttribute(True), New OperationalAttribute(False, PropertyOperationState.[ReadOnly])))

                Case Else
                    Me.HighLimitStaticValue.AddAttribute(New OperationalAttribute(False, PropertyOperationState.Invisible))
                    Me.HighLimitDynamicValue.Value.ReferenceIndexProperty.AddAttribute(New OperationalAttribute(False, PropertyOperationState.Invisible))

            End Select
        End Sub

        ''' <summary>
        ''' True only when the low side is enabled and its type is Dynamic; the high side is handled
        ''' independently below.
        ''' </summary>
        Protected Overridable Sub UpdateLowLimitDynamicValueState()
            Me.LowLimitDynamicValue.Value.ReferenceManagementEnabledProperty.Value = (Me.LimitEnable.Value.LowLimit.Value AndAlso Me.LowLimitType.Value = SmartSenseLimitType.Dynamic)
        End Sub
        Protected Overridable Sub UpdateHighLimitDynamicValueState()
            Me.HighLimitDynamicValue.Value.ReferenceManagementEnabledProperty.Value = (Me.LimitEnable.Value.HighLimit.Value AndAlso Me.HighLimitType.Value = SmartSenseLimitType.Dynamic)
        End Sub
    End Class

    ''' <summary>
    ''' Abstract base that hides Name from property browsing and adds no properties of its own
    ''' beyond those of SmartSenseEntityOwnableComponent.
    ''' </summary>
    <Serializable()>
    Public MustInherit Class SmartSenseUnit
        Inherits SmartSenseEntityOwnableComponent

#Region "PROPERTIES"

        <Browsable(False)>
        Public Overrides ReadOnly Property Name As GenericProperty(Of String)
            Get
                Return MyBase.Name
            End Get
        End Property

#End Region

#Region "CONSTRUCTORS"

        Public Sub New()
            MyBase.New()
        End Sub

        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region "METHODS"

        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' Written to XML through ComponentXmlWriter. It keeps a reference to the owning entity and
    ''' passes it on to any property value that can itself be owned.
    ''' </summary>
    <Serializable()>
    <ObjectXmlWriter(GetType(ComponentXmlWriter))>
    Public Class SmartSenseEntityOwnableComponent
        Inherits Braretix.Shared.Properties.Component
        Implements ISmartSenseEntityOwnable

#Region "CONSTRUCTORS"

        Public Sub New()
            MyBase.New()
        End Sub
        Public Sub New(ByVal name As String)
            MyBase.New(name)
        End Sub

        Public Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region "INTERFACES-IMPLEMENTATION"

#Region "ISmartSenseEntityOwnable IMPLEMENTATION"

        ''' <summary>
        ''' Excluded from serialization, so a deserialized component has no owner until
        ''' SetOwningEntity is called again.
        ''' </summary>
        <NonSerialized()>
        Private m_OwningEntity As ISmartSenseEntity

        Public ReadOnly Property OwningEntity As ISmartSenseEntity Implements ISmartSenseEntityOwnable.OwningEntity
            Get
                Return Me.m_OwningEntity
            End Get
        End Property

        ''' <summary>
        ''' The reference comparison makes a repeated call with the same entity, including Nothing
        ''' while there is no owner, do nothing. Only a real change reaches OnOwningEntityChanged
        ''' and the propagation.
        ''' </summary>
        Public Sub SetOwningEntity(ByVal entity As ISmartSenseEntity) Implements ISmartSenseEntityOwnable.SetOwningEntity
            If entity IsNot Me.m_OwningEntity Then
                Dim oldEntity As ISmartSenseEntity = Me.m_OwningEntity
                Me.m_OwningEntity = entity
                Me.OnOwningEntityChanged(oldEntity, entity)
            End If
        End Sub
        Protected Overridable Sub OnOwningEntityChanged(ByVal oldEntity As ISmartSenseEntity, ByVal newEntity As ISmartSenseEntity)
            Me.PropagateOwningEntity(newEntity)
        End Sub
        ''' <summary>
        ''' Walks every registered property and forwards the entity to values that implement
        ''' ISmartSenseEntityOwnable. Nested components and collections forward it further down.
        ''' Values that are Nothing or not ownable are skipped, because the TypeOf test is False for
        ''' them.
        ''' </summary>
        Protected Overridable Sub PropagateOwningEntity(ByVal entity As ISmartSenseEntity)
            For Each prop As ObjectProperty In Me.Properties
                If TypeOf prop.Value Is ISmartSenseEntityOwnable Then CType(prop.Value, ISmartSenseEntityOwnable).SetOwningEntity(entity)
            Next
        End Sub

#End Region

#End Region

    End Class

    ''' <summary>
    ''' Collection that keeps an owning entity and applies it to each ownable item, both when the
    ''' owner changes and when items are inserted or removed.
    ''' </summary>
    <Serializable()>
    Public Class SmartSenseEntityOwnableObjectPropertyContainerCollection(Of T As IObjectPropertyContainer)
        Inherits ObjectPropertyContainerCollection(Of T)
        Implements ISmartSenseEntityOwnable

#Region "CONSTRUCTORS"

        Public Sub New()
            MyBase.New()
        End Sub
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region "INTERFACES-IMPLEMENTATION"

#Region "ISmartSenseEntityOwnable IMPLEMENTATION"

        <NonSerialized()>
        Private m_OwningEntity As ISmartSenseEntity

        Public ReadOnly Property OwningEntity As ISmartSenseEntity Implements ISmartSenseEntityOwnable.OwningEntity
            Get
                Return Me.m_OwningEntity
            End Get
        End Property

        Public Sub SetOwningEntity(ByVal entity As ISmartSenseEntity) Implements ISmartSenseEntityOwnable.SetOwningEntity
            If entity IsNot Me.m_OwningEntity Then
                Dim oldEntity As ISmartSenseEntity = Me.m_OwningEntity
                Me.m_OwningEntity = entity
                Me.OnOwningEntityChanged(oldEntity, entity)
            End If
        End Sub
        Protected Overridable Sub OnOwningEntityChanged(ByVal oldEntity As ISmartSenseEntity, ByVal newEntity As ISmartSenseEntity)
            Me.PropagateOwningEntity(newEntity)
        End Sub
        Protected Overridable Sub PropagateOwningEntity(ByVal entity As ISmartSenseEntity)
            ' OfType skips items that do not implement the interface, so a mixed collection only
            ' updates its ownable items.
            For Each item As ISmartSenseEntityOwnable In Me.OfType(Of ISmartSenseEntityOwnable)()
                item.SetOwningEntity(entity)
            Next
        End Sub

        ''' <summary>
        ''' A new item takes the collection's current owner, which may be Nothing, before the base
        ''' insert handling runs.
        ''' </summary>
        Protected Overrides Sub OnInserted(ByVal index As Integer, ByVal value As T)
            Dim ownable As ISmartSenseEntityOwnable = TryCast(value, ISmartSenseEntityOwnable)
            If ownable IsNot Nothing Then ownable.SetOwningEntity(Me.OwningEntity)
            MyBase.OnInserted(index, value)
        End Sub
        ''' <summary>
        ''' A removed item is detached by setting its owner to Nothing. Its own SetOwningEntity then
        ''' clears the owner on its descendants too.
        ''' </summary>
        Protected Overrides Sub OnRemoved(ByVal index As Integer, ByVal value As T)
            Dim ownable As ISmartSenseEntityOwnable = TryCast(value, ISmartSenseEntityOwnable)
            If ownable IsNot Nothing Then ownable.SetOwningEntity(Nothing)
            MyBase.OnRemoved(index, value)
        End Sub

#End Region

#End Region

    End Class

    ''' <summary>
    ''' Immutable record of a value index and an optional CRC. A ValueCrc of Nothing means no CRC
    ''' was supplied.
    ''' </summary>
    Public Class SmartSenseAutoValueRegistrationInfo
#Region "PROPERTIES"
        Public ReadOnly Property ValueIndex As Integer
        Public ReadOnly Property ValueCrc As UInt32?
#End Region

#Region "CONSTRUCTORS"
        Public Sub New(ByVal valueIndex As Integer, ByVal valueCrc As UInt32?)
            Me.ValueIndex = valueIndex
            Me.ValueCrc = valueCrc
        End Sub
#End Region
    End Class

#Region "VALUE XML WRITER"

    Public Class SmartSenseEnumerationValueXmlWriter
        Inherits SmartSenseValueXmlWriter

#Region "CONSTRUCTORS"

        Public Sub New()
            MyBase.New()
        End Sub

#End Region

#Region "PROPERTIES"

        ''' <summary>
        ''' Gives typed access to the base ObjectToWrite. CType throws if the base holds an object
        ''' that is not a SmartSenseEnumerationValue.
        ''' </summary>
        Public Shadows Property ObjectToWrite As SmartSenseEnumerationValue
            Get
                Return CType(MyBase.ObjectToWrite, SmartSenseEnumerationValue)
            End Get
            Set(ByVal value As SmartSenseEnumerationValue)
                MyBase.ObjectToWrite = value
            End Set
        End Property

#End Region

#Region "METHODS"

        ''' <summary>
        ''' Accepts SmartSenseEnumerationValue and any type derived from it.
        ''' </summary>
        Public Overrides Function CanWrite(ByVal objectType As System.Type) As Boolean
            Return GetType(SmartSenseEnumerationValue).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' Only the Enumeration property is written differently. In CRC mode the output is a name
        ''' or key rather than the manager's index, so the CRC data depends on what the enumeration
        ''' is called, not on its position in the manager.
        ''' </summary>
        Protected Overrides Sub WritePropertyToXmlNode(ByVal prop As ObjectProperty, ByVal node As System.Xml.XmlNode)
            Select Case prop Is Me.ObjectToWrite.Enumeration
                Case True
                    Dim enumerationName As String
                    If Me.ObjectToWrite.IsComputingConfigurationCrcData Then
                        Dim enumerationFullKey As String = Me.ObjectToWrite.Enumeration.Value.EnumerationFullKey.Value
                        ' The null-conditional yields Nothing when GetEnumeration returns Nothing,
                        ' and that case becomes an empty string below.
                        Dim customEnumerationName As String = Me.ObjectToWrite.Enumeration.Value.GetEnumeration()?.Name
                        ' Custom enumerations are identified by their display name and predefined
                        ' ones by their full key; a missing value is written as an empty string.
                        If Braretix.Gpl.Model.CustomEnumerations.EnumerationHelper.IsCustomEnumeration(enumerationFullKey) Then
                            ' Custom
                            enumerationName = If(String.IsNullOrEmpty(customEnumerationName), String.Empty, customEnumerationName)
                        Else
                            ' Pre-defined
                            enumerationName = If(String.IsNullOrEmpty(enumerationFullKey), String.Empty, enumerationFullKey)
                        End If
                    Else
                        ' Outside CRC computation, the attribute holds the index that
                        ' EnumerationManager returns for the full key, converted to text.
                        enumerationName = CStr(Me.ObjectToWrite.EnumerationManager.GetEnumerationIndex(Me.ObjectToWrite.Enumeration.Value.EnumerationFullKey.Value))
                    End If

                    ' The attribute name comes from the resolver and is normalized before being
                    ' set on the node.
                    XmlTools.SetAttributeValue(XmlTools.NormalizeAttributeName(Me.XmlAttributeResolver.GetXmlPropertyName(prop)), node, enumerationName)

                Case Else
                    ' Every other property is written by the base SmartSenseValueXmlWriter
                    ' unchanged.
                    MyBase.WritePropertyToXmlNode(prop, node)

            End Select
        End Sub

#End Region

    End Class

#End Region

End Namespace
