' Models a configurable primitive variable whose kind, chosen from SimpleVariableType, decides the
' .NET type of its Value property and which side settings apply. InitializeProperties registers
' every setting as a named property, builds a Value property that matches the kind, and hooks the
' enum member collection. Later changes flow through OnPropertyChanged, which sends each setting
' to its own handler. The handlers recompute the operational state of the settings (enabled,
' read-only, disabled, hidden) and the range, precision, max length, enum provider and unit
' metadata on Value. Changing the kind replaces Value with a property of the new type and resets
' the settings to their defaults, while input to Value is converted and type-checked through
' OnValidateValue.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.Variables
Imports Braretix.Gpl.Info
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools

Namespace Configuration.Variables
    ''' <summary>
    ''' Represents a primitive variable of the programming language.
    ''' </summary>
    ''' <remarks>
    ''' In the language, primitive variables cover the
    ''' standard set of primitive data types.</remarks>
    <Serializable()> _
    Public Class SimpleVariable
        Inherits Variable

#Region " Constructors "

        ''' <summary>
        ''' Adds nothing of its own; the settings of this class are created in the
        ''' InitializeProperties override.
        ''' </summary>
        Public Sub New()
            MyBase.New()

        End Sub

        ''' <summary>
        ''' Restoring is left to the base; for the Value property the DeserializeProperty override
        ''' below first rebuilds Value to match the kind before reading its data.
        ''' </summary>
        Public Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)

        End Sub

#End Region

#Region " Public Members "

        ''' <summary>
        ''' Maps the selected kind to a .NET type through GetNativeMappedType. Conversion,
        ''' validation, GetDefaultValue and the generic type of the Value property all follow this
        ''' type, so it changes whenever SimpleValueType changes.
        ''' </summary>
        Public Overrides ReadOnly Property ValueType() As Type
            Get
                Return Me.SimpleValueType.Value.GetNativeMappedType()
            End Get
        End Property

        ''' <summary>
        ''' Shows the kind by its SimpleVariableType name rather than by the mapped .NET type.
        ''' </summary>
        Public Overrides Function DisplayableValueType() As String
            Return Me.SimpleValueType.Value.ToString()
        End Function

        ''' <summary>
        ''' The variable's kind; the CustomEnumProvider attribute points the editor at
        ''' OnQuerySimpleValueType for the kinds it can offer. This accessor and the ones below cast
        ''' a named entry of Properties, so each name must match the one registered in
        ''' InitializeProperties.
        ''' </summary>
        <Category("Selection")> _
        <DisplayName("Type")> _
        <CustomEnumProvider("OnQuerySimpleValueType", False, True)> _
        <DefaultValue(3)> _
        Public Overridable ReadOnly Property SimpleValueType() As GenericProperty(Of SimpleVariableType)
            Get
                Return CType(Me.Properties("SimpleValueType"), GenericProperty(Of SimpleVariableType))
            End Get
        End Property

        ''' <summary>
        ''' Switches Minimum and Maximum from read-only to editable. When it is on, the range
        ''' attribute on Value uses those bounds instead of the full Single span.
        ''' </summary>
        <Category("Range Management")> _
        <DisplayName("Use range")> _
        <DefaultValue(False)> _
        Public ReadOnly Property UseRange() As GenericProperty(Of Boolean)
            Get
                Return CType(Me.Properties("UseRange"), GenericProperty(Of Boolean))
            End Get
        End Property

        ''' <summary>
        ''' Lower bound used for the range attribute on Value only while UseRange is on; it starts
        ''' read-only, and RefreshMinimumOperationalAttribute re-evaluates that state.
        ''' </summary>
        <Category("Range Management")> _
        <DefaultValue(0)> _
        <Range(Double.NegativeInfinity, Double.PositiveInfinity)>
        <Operational(False, PropertyOperationState.ReadOnly)>
        Public ReadOnly Property Minimum() As GenericProperty(Of Single)
            Get
                Return CType(Me.Properties("Minimum"), GenericProperty(Of Single))
            End Get
        End Property

        ''' <summary>
        ''' Upper bound, stored as Single although its default is given as Integer.MaxValue;
        ''' RefreshValueRangeAttribute pairs it with Minimum.
        ''' </summary>
        <Category("Range Management")> _
        <DefaultValue(Integer.MaxValue)> _
        <Range(Double.NegativeInfinity, Double.PositiveInfinity)>
        <Operational(False, PropertyOperationState.ReadOnly)>
        Public ReadOnly Property Maximum() As GenericProperty(Of Single)
            Get
                Return CType(Me.Properties("Maximum"), GenericProperty(Of Single))
            End Get
        End Property

        ''' <summary>
        ''' When this is turned off, OnUsePrecisionChanged resets Precision to its default of 4
        ''' decimals.
        ''' </summary>
        <Category("Precision Management")> _
        <DisplayName("Use precision")> _
        <DefaultValue(False)> _
        Public ReadOnly Property UsePrecision() As GenericProperty(Of Boolean)
            Get
                Return CType(Me.Properties("UsePrecision"), GenericProperty(Of Boolean))
            End Get
        End Property

        ''' <summary>
        ''' Number of decimals, limited to 0 through 7. ToString also uses it to build the display
        ''' format, even while UsePrecision is off.
        ''' </summary>
        <Category("Precision Management")> _
        <DisplayName("Number of decimals")> _
        <Range(0, 7)> _
        <DefaultValue(4)> _
        <Operational(False, PropertyOperationState.ReadOnly)>
        Public ReadOnly Property Precision() As GenericProperty(Of Integer)
            Get
                Return CType(Me.Properties("Precision"), GenericProperty(Of Integer))
            End Get
        End Property

        ''' <summary>
        ''' Controls whether a unit is attached to Value; it only has an effect for the numeric
        ''' kind, whose Value property supports units.
        ''' </summary>
        <Category("Units Management")> _
        <DisplayName("Use units")> _
        <DefaultValue(False)> _
        Public ReadOnly Property UseUnits() As GenericProperty(Of Boolean)
            Get
                Return CType(Me.Properties("UseUnits"), GenericProperty(Of Boolean))
            End Get
        End Property

        ''' <summary>
        ''' Unit applied to Value when the project's measurement system is US and UseUnits is on.
        ''' </summary>
        <Category("Units Management")> _
        <DisplayName("US unit")> _
        <DefaultValue(95)> _
        <Operational(False, PropertyOperationState.ReadOnly)>
        Public ReadOnly Property UsUnit() As GenericProperty(Of EngineeringUnits)
            Get
                Return CType(Me.Properties("UsUnit"), GenericProperty(Of EngineeringUnits))
            End Get
        End Property

        ''' <summary>
        ''' Unit applied to Value when the project's measurement system is Metric and UseUnits is
        ''' on.
        ''' </summary>
        <Category("Units Management")> _
        <DisplayName("Metric unit")> _
        <DefaultValue(95)> _
        <Operational(False, PropertyOperationState.ReadOnly)>
        Public ReadOnly Property SiUnit() As GenericProperty(Of EngineeringUnits)
            Get
                Return CType(Me.Properties("SiUnit"), GenericProperty(Of EngineeringUnits))
            End Get
        End Property

        ''' <summary>
        ''' The property object behind Value is replaced whenever the value type changes, so callers
        ''' should read Value again rather than keep a reference. OnValidateValue, named in
        ''' CustomValidator, converts and checks input.
        ''' </summary>
        <Category("Configuration")> _
        <DisplayName("Value")> _
        <DefaultValue(0)> _
        <CustomValidator("OnValidateValue")> _
        Public Overrides ReadOnly Property Value() As ObjectProperty
            Get
                Return Me.Properties("Value")
            End Get
        End Property

        ''' <summary>
        ''' For the numeric kind this flag is passed into the range attribute on Value, and a change
        ''' to it runs the same refresh as a UseRange change.
        ''' </summary>
        <Category("Configuration")> _
        <DisplayName("Support null value")> _
        <DefaultValue(False)>
        Public ReadOnly Property SupportNullValue As GenericProperty(Of Boolean)
            Get
                Return CType(Properties("SupportNullValue"), GenericProperty(Of Boolean))
            End Get
        End Property


        ''' <summary>
        ''' The member list of the enum kind; new entries made from the editor are built by
        ''' AddEnumMemberToCollection, named in the ManageableCollection attribute.
        ''' </summary>
        <Category("Enumeration")> _
        <DisplayName("Members")> _
        <ManageableCollection(True, ElementsName:="", AddContentMethodName:="AddEnumMemberToCollection")> _
        <Operational(False)> _
        Public ReadOnly Property EnumMembers() As GenericProperty(Of ObjectPropertyContainerCollection(Of VariableEnumMember))
            Get
                Return CType(Me.Properties("EnumMembers"), GenericProperty(Of ObjectPropertyContainerCollection(Of VariableEnumMember)))
            End Get
        End Property

        ''' <summary>
        ''' When False, the enum provider on Value limits choices to EnumMembers. When True, custom
        ''' values are accepted, and UseRange, Minimum and Maximum become usable for the enum kind.
        ''' </summary>
        <Category("Enumeration")> _
        <DisplayName("Allow custom values")> _
        <DefaultValue(True)> _
        <Operational(False)> _
        Public Overridable ReadOnly Property AllowCustomValues() As GenericProperty(Of Boolean)
            Get
                Return CType(Me.Properties("AllowCustomValues"), GenericProperty(Of Boolean))
            End Get
        End Property

        ''' <summary>
        ''' Usable only for the string kind; turning it on adds a MaxLengthAttribute to Value.
        ''' </summary>
        <Category("Max Length Management")> _
        <DisplayName("Use max length")> _
        <DefaultValue(False)>
        <Operational(False)>
        Public ReadOnly Property UseMaxLength() As GenericProperty(Of Boolean)
            Get
                Return CType(Properties("UseMaxLength"), GenericProperty(Of Boolean))
            End Get
        End Property

        ''' <summary>
        ''' Character limit placed on Value through MaxLengthAttribute while UseMaxLength is on.
        ''' </summary>
        <Category("Max Length Management")> _
        <DisplayName("Max length")> _
        <DefaultValue(32)>
        <Operational(False)>
        Public ReadOnly Property MaxLength() As GenericProperty(Of Integer)
            Get
                Return CType(Properties("MaxLength"), GenericProperty(Of Integer))
            End Get
        End Property
#End Region

        ''' <summary>
        ''' Registers every setting before anything reads them. The kind must exist before ValueType
        ''' is evaluated, and EnumMembers must exist before its collection is hooked.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            ' SimpleValueType comes first because ValueType, which the adapt call below reads,
            ' depends on it.
            Me.AddProperty(New GenericProperty(Of SimpleVariableType)(Me, "SimpleValueType"))
            ' EnumMembers is the only setting created with an initial value, an empty collection,
            ' so the handler registration below has an object to attach to.
            Me.AddProperty(New GenericProperty(Of ObjectPropertyContainerCollection(Of VariableEnumMember))(Me, "EnumMembers", New ObjectPropertyContainerCollection(Of VariableEnumMember)()))
            Me.AddProperty(New GenericProperty(Of Boolean)(Me, "AllowCustomValues"))
            Me.AddProperty(New GenericProperty(Of Boolean)(Me, "UseRange"))
            Me.AddProperty(New GenericProperty(Of Single)(Me, "Minimum"))
            Me.AddProperty(New GenericProperty(Of Single)(Me, "Maximum"))
            Me.AddProperty(New GenericProperty(Of Boolean)(Me, "UsePrecision"))
            Me.AddProperty(New GenericProperty(Of Integer)(Me, "Precision"))
            Me.AddProperty(New GenericProperty(Of Boolean)(Me, "UseUnits"))
            Me.AddProperty(New GenericProperty(Of EngineeringUnits)(Me, "UsUnit"))
            Me.AddProperty(New GenericProperty(Of EngineeringUnits)(Me, "SiUnit"))
            Me.AddProperty(New GenericProperty(Of Boolean)(Me, "UseMaxLength"))
            Me.AddProperty(New GenericProperty(Of Integer)(Me, "MaxLength"))
            Me.AddProperty(New GenericProperty(Of Boolean)(Me, "SupportNullValue"))

            ' Builds the Value property for the type of the kind. It runs after all settings exist
            ' because it may insert or replace Value in the property list.
            AdaptValuePropertyToValueType(Me.ValueType)

            'Listen to enum member changes to update attributes and project config
            RegisterEnumMemberCollectionHandlers(EnumMembers.Value)

            'Set the default value
            If Not Me.Value.IsReadOnly Then
                ' Seeds Value with String.Empty for strings or the type default otherwise; a
                ' read-only Value keeps what it already holds.
                Me.Value.Value = GetDefaultValue()
            End If

            'Validate the property
            Save()
        End Sub

#Region "Adapt value property to variable value type"

        ''' <summary>
        ''' The eleven built-in numeric types. A Value of one of these types gets a property with
        ''' units, and any other type gets a plain GenericProperty.
        ''' </summary>
        Public Shared NumericTypes() As Type = New Type() {
            GetType(Byte), GetType(SByte),
            GetType(Short), GetType(UShort),
            GetType(Integer), GetType(UInteger),
            GetType(Long), GetType(ULong),
            GetType(Single), GetType(Double),
            GetType(Decimal)}

        ''' <summary>
        ''' Makes sure the Value property is of the right generic type for targetType, returning
        ''' True only when it had to be rebuilt. A rebuild happens when Value is missing, when its
        ''' units support disagrees with whether targetType is numeric, or when its value type
        ''' differs. Example: moving from String to Single finds a GenericProperty(Of String)
        ''' without units against a numeric target, so a PropertyWithUnits(Of Single) replaces it.
        ''' </summary>
        Private Function AdaptValuePropertyToValueType(ByVal targetType As Type) As Boolean
            ' newValueKind tells whether the current Value property is a property with units
            ' (IPropertyWithUnits). existingValueKind tells whether the target type is numeric, and
            ' numeric types get a property with units.
            Dim newValueKind As Boolean = (TypeOf Me.Value Is IPropertyWithUnits)
            ' A Nothing target counts as non-numeric, so it never asks for a property with units.
            Dim existingValueKind = If(targetType IsNot Nothing, NumericTypes.Contains(targetType), False)
            Dim hasPropertyChanged As Boolean

            ' The Nothing check comes first, so the ValueType access on the right is never reached
            ' when there is no property.
            If Me.Value Is Nothing OrElse (newValueKind <> existingValueKind) OrElse Me.Value.ValueType IsNot targetType Then
                Dim newProperty = CreateValueProperty(targetType, existingValueKind)
                AddOrReplaceValueProperty(newProperty)

                hasPropertyChanged = True
            Else
                hasPropertyChanged = False
            End If

            Return hasPropertyChanged
        End Function

        ''' <summary>
        ''' Creates the Value property through reflection, because the generic argument is only
        ''' known at run time. Both kinds of property receive this object as owner and the name
        ''' Value, so either one takes the same slot in Properties.
        ''' </summary>
        Protected Overridable Function CreateValueProperty(ByVal valueType As Type, withUnits As Boolean) As ObjectProperty
            If withUnits Then
                ' Closes the open PropertyWithUnits(Of ) over the target type; for example, Single
                ' gives PropertyWithUnits(Of Single).
                Dim propertyWithUnitsType = GetType(PropertyWithUnits(Of )).MakeGenericType(valueType)
                Dim propertyWithUnits = DirectCast(Activator.CreateInstance(propertyWithUnitsType, Me, NameOf(Value)), ObjectProperty)
                Dim piu = CType(propertyWithUnits, IPropertyWithUnits)
                ' Units are frozen when the property is created; the unit actually used is
                ' supplied later through SetBaseUnits in RefreshValueUnitAttribute.
                piu.FreezeUnits = True
                Return propertyWithUnits

            Else
                ' Non-numeric types such as String get a plain GenericProperty of that type
                ' without unit support, so RefreshValueUnitAttribute leaves them alone.
                Dim genericPropertyType = GetType(GenericProperty(Of )).MakeGenericType(valueType)
                Return DirectCast(Activator.CreateInstance(genericPropertyType, Me, NameOf(Value)), ObjectProperty)
            End If
        End Function

        ''' <summary>
        ''' Swaps the Value property while keeping its position in the property list.
        ''' </summary>
        Private Sub AddOrReplaceValueProperty(newProperty As ObjectProperty)
            ' The index is read before the removal. A value of -1 means no Value was registered
            ' yet, and in that case the new property is appended.
            Dim valueIndex = IndexOfProperty(Value)

            RemoveProperty(Value)

            If valueIndex <> -1 Then
                InsertProperty(valueIndex, newProperty)
            Else
                AddProperty(newProperty)
            End If
        End Sub


#End Region

#Region " OnPropertyChanged implementation "

        ''' <summary>
        ''' When the serialized Value is reached, the property object is first rebuilt for the
        ''' current ValueType, and then the data is read into the replacement. Value is read again
        ''' after the adapt call, so the prop argument may already be the discarded object.
        ''' </summary>
        Protected Overrides Sub DeserializeProperty(prop As ObjectProperty, info As Runtime.Serialization.SerializationInfo)
            If prop Is Value Then
                AdaptValuePropertyToValueType(ValueType)
                Value.Deserialize(info)
            Else
                MyBase.DeserializeProperty(prop, info)
            End If

        End Sub

        ''' <summary>
        ''' Central dispatcher for setting changes. Handler bookkeeping for the enum collection runs
        ''' outside the ShouldHandleChange gate, so the handlers follow the collection object even
        ''' when other handling is skipped. Matched handlers run with ManualChange set, which
        ''' RefreshValueEnumProviderAttributeAfterEnummembersChanged checks to avoid a nested
        ''' refresh, and the Finally clears it even if a handler throws. The base is notified last,
        ''' after this class has adjusted its attributes.
        ''' </summary>
        Protected Overrides Sub OnPropertyChanged(ByVal e As PropertyValueChangedEventArgs)
            If e.RootEvent.Property Is EnumMembers Then
                'try intercept the OldValue references change of the EnumMembers property
                'so that on the NewValue we can register the enum member related handlers
                If e.RootEvent.ValueChanged Then
                    ' Unhooking the old collection stops a replaced list from still driving
                    ' refreshes of this variable.
                    If e.OldValue IsNot Nothing Then
                        UnregisterEnumMemberCollectionHandlers(DirectCast(e.OldValue, ObjectPropertyContainerCollection(Of VariableEnumMember)))
                    End If

                    If e.NewValue IsNot Nothing Then
                        RegisterEnumMemberCollectionHandlers(DirectCast(e.NewValue, ObjectPropertyContainerCollection(Of VariableEnumMember)))
                    End If
                End If
            End If

            If ShouldHandleChange(e) Then
                Me.ManualChange = True
                Try
                    ' Each Case compares property objects by reference, so each registered
                    ' property object leads to one handler, and the first match wins.
                    Select Case True
                        Case ReferenceEquals(e.RootEvent.[Property], Me.SimpleValueType)
                            OnSimpleValueTypeChanged(e)
                        Case ReferenceEquals(e.RootEvent.[Property], Me.UseRange)
                            OnUseRangeChanged(e)
                        Case ReferenceEquals(e.RootEvent.[Property], Me.UseMaxLength)
                            OnUseMaxLengthChanged(e)
                        Case ReferenceEquals(e.RootEvent.[Property], Me.MaxLength)
                            OnMaxLengthChanged(e)
                        Case ReferenceEquals(e.RootEvent.[Property], Me.Minimum)
                            OnMinimumChanged(e)
                        Case ReferenceEquals(e.RootEvent.[Property], Me.Maximum)
                            OnMaximumChanged(e)
                        Case ReferenceEquals(e.RootEvent.[Property], Me.UsePrecision)
                            OnUsePrecisionChanged(e)
                        Case ReferenceEquals(e.RootEvent.[Property], Me.Precision)
                            OnPrecisionChanged(e)
                        Case ReferenceEquals(e.RootEvent.[Property], Me.UseUnits)
                            OnUseUnitsChanged(e)
                        Case ReferenceEquals(e.RootEvent.[Property], Me.UsUnit)
                            OnUsUnitChanged(e)
                        Case ReferenceEquals(e.RootEvent.[Property], Me.SiUnit)
                            OnSiUnitChanged(e)
                        Case ReferenceEquals(e.RootEvent.[Property], Me.AllowCustomValues)
                            OnAllowCustomValuesChanged(e)
                        ' This branch matches on the event's own property instead of its root
                        ' event, unlike the other branches.
                        Case ReferenceEquals(e.[Property], Me.EnumMembers)
                            OnEnumMembersChanged(e)
                        ' SupportNullValue feeds the range attribute on Value, so its change
                        ' reuses the UseRange handler, which rebuilds that attribute with the new
                        ' null flag.
                        Case ReferenceEquals(e.RootEvent.[Property], Me.SupportNullValue)
                            OnUseRangeChanged(e)
                        Case Else
                            'Other property change: Nothing to do
                    End Select
                Finally
                    Me.ManualChange = False
                End Try
            End If
            MyBase.OnPropertyChanged(e)
        End Sub

        ''' <summary>
        ''' Attributes are removed with Reset while the old Value property still exists. Defaults
        ''' are then applied, which may replace Value with a property of the new type, and Assign
        ''' puts the attributes on the current one. Reversing this order would leave old attributes
        ''' on the discarded property and none on the new one. The type-changed event carries mapped
        ''' .NET types rather than SimpleVariableType values.
        ''' </summary>
        Private Sub OnSimpleValueTypeChanged(ByVal e As PropertyValueChangedEventArgs)
            'Refresh the attributes
            If ShouldHandleAttributes() Then
                RefreshAttributes(AttributeAction.Reset)
            End If

            'Reset to the defaults
            ResetToDefaults()

            'Refresh the attributes
            If ShouldHandleAttributes() Then
                RefreshAttributes(AttributeAction.Assign)
            End If

            'Raise the type changed event
            OnTypeChanged(New PropertyValueChangedEventArgs(e.[Property], CType(e.OldValue, SimpleVariableType).GetNativeMappedType(), CType(e.NewValue, SimpleVariableType).GetNativeMappedType()))
        End Sub

        ''' <summary>
        ''' Used for both UseRange and SupportNullValue changes; it re-evaluates whether Minimum and
        ''' Maximum are editable and rebuilds the range attribute on Value.
        ''' </summary>
        Private Sub OnUseRangeChanged(ByVal e As PropertyValueChangedEventArgs)
            If ShouldHandleAttributes() Then
                'Refresh the attributes on the minimum and maximum properties
                '  of a numeric variable and on the value property
                RefreshMinimumOperationalAttribute(AttributeAction.Assign)
                RefreshMaximumOperationalAttribute(AttributeAction.Assign)
                RefreshValueRangeAttribute(AttributeAction.Assign)
            End If
        End Sub

        Private Sub OnUseMaxLengthChanged(ByVal e As PropertyValueChangedEventArgs)
            If ShouldHandleAttributes() Then
                'Refresh the attributes on the MaxLength property of a string variable and on the value property
                RefreshMaxLengthOperationalAttribute(AttributeAction.Assign)
                RefreshValueMaxLengthAttribute(AttributeAction.Assign)
            End If
        End Sub

        Private Sub OnMaxLengthChanged(ByVal e As PropertyValueChangedEventArgs)
            If ShouldHandleAttributes() Then
                'Refresh the attributes on the value property
                RefreshValueMaxLengthAttribute(AttributeAction.Assign)
            End If
        End Sub

        ''' <summary>
        ''' A change to either bound only matters to the range attribute, which is rebuilt from both
        ''' bounds each time.
        ''' </summary>
        Private Sub OnMinimumChanged(ByVal e As PropertyValueChangedEventArgs)
            If ShouldHandleAttributes() Then
                'Refresh the attributes on the value property
                RefreshValueRangeAttribute(AttributeAction.Assign)
            End If
        End Sub

        ''' <summary>
        ''' Same as OnMinimumChanged; both bounds feed a single RangeAttribute.
        ''' </summary>
        Private Sub OnMaximumChanged(ByVal e As PropertyValueChangedEventArgs)
            If ShouldHandleAttributes() Then
                'Refresh the attributes on the value property
                RefreshValueRangeAttribute(AttributeAction.Assign)
            End If
        End Sub

        ''' <summary>
        ''' Turning precision off restores Precision to its default before the attributes are
        ''' rebuilt, so the read-only Precision field shows the default and Value loses its
        ''' precision attribute.
        ''' </summary>
        Private Sub OnUsePrecisionChanged(ByVal e As PropertyValueChangedEventArgs)
            If Not Me.UsePrecision.Value Then
                Me.Precision.ResetToDefault()
            End If
            If ShouldHandleAttributes() Then
                'Refresh the attributes on the Precision property of a numeric variable and on the value property
                RefreshPrecisionOperationalAttribute(AttributeAction.Assign)
                RefreshValuePrecisionAttribute(AttributeAction.Assign)
            End If
        End Sub

        Private Sub OnPrecisionChanged(ByVal e As PropertyValueChangedEventArgs)
            If ShouldHandleAttributes() Then
                'Refresh the attributes on the value property
                RefreshValuePrecisionAttribute(AttributeAction.Assign)
            End If
        End Sub

        ''' <summary>
        ''' Both unit fields become editable or read-only together, and the unit on Value is
        ''' recomputed.
        ''' </summary>
        Private Sub OnUseUnitsChanged(ByVal e As PropertyValueChangedEventArgs)
            If ShouldHandleAttributes() Then
                'Refresh the attributes on the UsUnit, SiUnit and value properties
                RefreshUsUnitOperationalAttribute(AttributeAction.Assign)
                RefreshSiUnitOperationalAttribute(AttributeAction.Assign)
                RefreshValueUnitAttribute(AttributeAction.Assign)
            End If
        End Sub

        Private Sub OnUsUnitChanged(ByVal e As PropertyValueChangedEventArgs)
            If ShouldHandleAttributes() Then
                'Refresh the attributes on the value property
                RefreshValueUnitAttribute(AttributeAction.Assign)
            End If
        End Sub

        Private Sub OnSiUnitChanged(ByVal e As PropertyValueChangedEventArgs)
            If ShouldHandleAttributes() Then
                'Refresh the attributes on the value property
                RefreshValueUnitAttribute(AttributeAction.Assign)
            End If
        End Sub

        ''' <summary>
        ''' Allowing custom values changes what the enum kind accepts. With it on, UseRange and the
        ''' bounds become usable, and the enum provider stops limiting Value to the listed members.
        ''' The string-related refreshes also run, although their outcome depends only on the kind
        ''' and on UseMaxLength.
        ''' </summary>
        Private Sub OnAllowCustomValuesChanged(ByVal e As PropertyValueChangedEventArgs)
            If ShouldHandleAttributes() Then
                'On enum: Refresh the attributes on the max/min properties, and the use range property
                'On string: Refresh the attributes on the max length propperty, and the use max length property
                RefreshMinimumOperationalAttribute(AttributeAction.Assign)
                RefreshMaximumOperationalAttribute(AttributeAction.Assign)
                RefreshUseRangeAttributes(AttributeAction.Assign)
                RefreshUseMaxLengthAttributes(AttributeAction.Assign)
                RefreshMaxLengthAttributes(AttributeAction.Assign)

                'Refresh the attributes on the value property
                RefreshValueAttributes(AttributeAction.Assign)
            End If
        End Sub

        ''' <summary>
        ''' Handles changes reported on the EnumMembers property itself; insertions and removals in
        ''' the collection are also caught by OnEnumMemberChanged.
        ''' </summary>
        Private Sub OnEnumMembersChanged(ByVal e As PropertyValueChangedEventArgs)
            If ShouldHandleAttributes() Then
                'Refresh the attributes on the value property
                RefreshValueEnumProviderAttribute(AttributeAction.Assign)
            End If
        End Sub
#End Region

#Region " Enum member management "

        ''' <summary>
        ''' Both insertion and removal lead to OnEnumMemberChanged.
        ''' UnregisterEnumMemberCollectionHandlers must remove this same pair when the collection is
        ''' replaced.
        ''' </summary>
        Private Sub RegisterEnumMemberCollectionHandlers(ByVal collection As ObjectPropertyContainerCollection(Of VariableEnumMember))
            AddHandler collection.Inserted, AddressOf OnEnumMemberChanged
            AddHandler collection.Removed, AddressOf OnEnumMemberChanged
        End Sub

        Private Sub UnregisterEnumMemberCollectionHandlers(ByVal collection As ObjectPropertyContainerCollection(Of VariableEnumMember))
            RemoveHandler collection.Inserted, AddressOf OnEnumMemberChanged
            RemoveHandler collection.Removed, AddressOf OnEnumMemberChanged
        End Sub

        ''' <summary>
        ''' While the collection is in batch update, the enum provider refresh is put off until the
        ''' batch ends and then done once; outside a batch it runs immediately.
        ''' </summary>
        Private Sub OnEnumMemberChanged(ByVal send As Object, ByVal e As PowerListEventArgs(Of VariableEnumMember))
            If EnumMembers.InUpdate Then
                'If we are in Update mode (importing from Kit.xml),
                '  the refresh of value property attributes must not occur prematurely
                'Here, we attach the BatchUpdate event handler, which fires only once
                ' in the context of a batch (update mode), once changes have been completed
                If Not m_EnumMembersChanged Then
                    ' Subscribing only on the first change of a batch keeps later changes from
                    ' adding the handler again, which would run the refresh more than once.
                    AddHandler EnumMembers.BatchUpdateFinished, AddressOf OnEnumMemersBatchFinished
                End If

                'We proceed to set the "m_EnumMembersChanged" flag, 
                ' so we know at the end of the "batch" that a refresh is required on the "Value" property attributes
                m_EnumMembersChanged = True

            Else
                'Here, we are in Normal update mode (not importing):
                ' the refresh of value property attributes may occur safely
                RefreshValueEnumProviderAttributeAfterEnummembersChanged()
            End If
        End Sub

        ''' <summary>
        ''' Skips the refresh when ManualChange is already set, as it is inside OnPropertyChanged
        ''' handlers and AddEnumMemberToCollection; the latter refreshes Value itself after
        ''' inserting.
        ''' </summary>
        Private Sub RefreshValueEnumProviderAttributeAfterEnummembersChanged()
            If Not Me.ManualChange Then
                Me.ManualChange = True
                Try
                    If ShouldHandleAttributes() Then
                        'Refresh the attributes on the value property
                        RefreshValueEnumProviderAttribute(AttributeAction.Assign)
                    End If
                Finally
                    Me.ManualChange = False
                End Try
            End If
        End Sub

        'Flag to track changes of the "EnumMembers" property
        ' used by OnEnumMemersBatchFinished handler
        <NonSerialized()> _
        Private m_EnumMembersChanged As Boolean = False

        ''' <summary>
        ''' Runs at the end of a batch and acts only if m_EnumMembersChanged recorded a member
        ''' change. That field marks both a pending refresh and an active subscription, and it is
        ''' NonSerialized, so a deserialized variable starts with nothing pending. The handler is
        ''' removed and the flag cleared before the refresh, so the next batch subscribes again from
        ''' the start.
        ''' </summary>
        Private Sub OnEnumMemersBatchFinished(ByVal sender As Object, ByVal e As EventArgs)
            'If an "enum member" change "batch" is finished,
            '  and the flag "EnumMembersChanged" was set to True,
            '  we perform the refresh of value property attributes
            If m_EnumMembersChanged Then
                RemoveHandler EnumMembers.BatchUpdateFinished, AddressOf OnEnumMemersBatchFinished
                m_EnumMembersChanged = False
                RefreshValueEnumProviderAttributeAfterEnummembersChanged()
            End If
        End Sub

#End Region

#Region " OnTreeChanged implementation "

        ''' <summary>
        ''' Moves the MeasurementSystemChanged subscription from the old tree's project to the new
        ''' one, so unit refreshes follow the project the variable now belongs to. Both trees are
        ''' cast to VariableManager. The unit refresh at the end runs without the
        ''' ShouldHandleAttributes check.
        ''' </summary>
        Protected Overrides Sub OnTreeChanged(ByVal oldTree As ITree(Of IVariableComponent), ByVal newTree As ITree(Of IVariableComponent))
            If oldTree IsNot Nothing AndAlso DirectCast(oldTree, VariableManager).Project IsNot Nothing Then
                RemoveHandler DirectCast(oldTree, VariableManager).Project.MeasurementSystemChanged, AddressOf OnProjectMeasurementSystemChanged
            End If

            If newTree IsNot Nothing AndAlso DirectCast(newTree, VariableManager).Project IsNot Nothing Then
                AddHandler DirectCast(newTree, VariableManager).Project.MeasurementSystemChanged, AddressOf OnProjectMeasurementSystemChanged
            End If

            ' Reapplies the unit on Value for the current project; with no project, the unit is
            ' cleared.
            RefreshValueUnitAttribute(AttributeAction.Assign)
        End Sub
#End Region

#Region " OnProjectMeasurementSystemChanged implementation "

        ''' <summary>
        ''' Switching the project between Metric and US swaps the unit on Value between SiUnit and
        ''' UsUnit.
        ''' </summary>
        Private Sub OnProjectMeasurementSystemChanged(ByVal sender As Object, ByVal e As EventArgs)
            If ShouldHandleAttributes() Then
                'Refresh the attributes on the value property
                RefreshValueUnitAttribute(AttributeAction.Assign)
            End If
        End Sub

#End Region

#Region " Private utility methods "
        ''' <summary>
        ''' Restores every range, length, precision and unit setting to its DefaultValue, then
        ''' rebuilds Value for the new type and seeds it. SimpleValueType, EnumMembers,
        ''' AllowCustomValues and SupportNullValue keep their current values.
        ''' </summary>
        Protected Sub ResetToDefaults()
            'Set the default values for all the properties
            Me.UseRange.ResetToDefault()
            Me.Minimum.ResetToDefault()
            Me.Maximum.ResetToDefault()
            Me.UseMaxLength.ResetToDefault()
            Me.MaxLength.ResetToDefault()
            Me.UsePrecision.ResetToDefault()
            Me.Precision.ResetToDefault()
            Me.UseUnits.ResetToDefault()
            Me.UsUnit.ResetToDefault()
            Me.SiUnit.ResetToDefault()
            Dim defaultValue = GetDefaultValue()
            ' The type of the default value, not ValueType, drives the adapt call. For strings
            ' this is String because GetDefaultValue returns String.Empty, while a Nothing default
            ' gives a Nothing target.
            Dim defaultValueType = If(defaultValue IsNot Nothing, defaultValue.GetType(), Nothing)

            'Adapt value property to variable value type
            AdaptValuePropertyToValueType(defaultValueType)

            'Set the default values for the value
            If Not Me.Value.IsReadOnly Then
                Me.Value.Value = defaultValue
            End If
        End Sub

#Region "Refresh variable dedicated attributes"

        ''' <summary>
        ''' Reset makes every operational refresh here yield Disabled and strips the metadata on
        ''' Value, while Assign recomputes both from the current kind and flags. The base class
        ''' attributes are refreshed first.
        ''' </summary>
        Protected Overrides Sub RefreshAttributes(ByVal action As AttributeAction)
            MyBase.RefreshAttributes(action)

            'Refresh the attributes on the simple variable properties
            RefreshUseRangeAttributes(action)
            RefreshMinimumAttributes(action)
            RefreshMaximumAttributes(action)
            RefreshUseMaxLengthAttributes(action)
            RefreshMaxLengthAttributes(action)
            RefreshUsePrecisionAttributes(action)
            RefreshPrecisionAttributes(action)
            RefreshUseUnitsAttributes(action)
            RefreshUsUnitAttributes(action)
            RefreshSiUnitAttributes(action)
            RefreshValueAttributes(action)
            RefreshEnumMembersAttributes(action)
            RefreshAllowEditEnumValueAttributes(action)
            RefreshSupportsNullValueAttributes(action)
        End Sub

        ''' <summary>
        ''' Enabled is expressed by having no OperationalAttribute, so that case removes the
        ''' attribute. ReadOnly, Disabled and Hidden each add one that carries the state, and any
        ''' other state leaves the property untouched.
        ''' </summary>
        Protected Sub SetPropertyOperationalAttribute(ByVal prop As ObjectProperty, ByVal state As PropertyOperationState)
            Select Case state
                Case PropertyOperationState.Enabled
                    prop.RemoveAttribute(Of OperationalAttribute)()

                Case PropertyOperationState.ReadOnly
                    prop.AddAttribute(New OperationalAttribute(False, state))

                Case PropertyOperationState.Disabled
                    prop.AddAttribute(New OperationalAttribute(False, state))

                Case PropertyOperationState.Hidden
                    prop.AddAttribute(New OperationalAttribute(False, state))
            End Select
        End Sub

        Private Sub RefreshUseRangeAttributes(ByVal action As AttributeAction)
            RefreshUseRangeOperationalAttribute(action)
        End Sub

        ''' <summary>
        ''' Example: the Numeric kind gives Enabled, and Enum gives Enabled only with
        ''' AllowCustomValues. String, any other kind, or a Reset action gives Disabled.
        ''' </summary>
        Private Sub RefreshUseRangeOperationalAttribute(ByVal action As AttributeAction)
            'Retrieve operational state to set for UseRange property
            Dim operationalState As PropertyOperationState = PropertyOperationState.Disabled
            If action = AttributeAction.Assign Then
                If Me.SimpleValueType.Value = SimpleVariableType.Numeric OrElse (Me.SimpleValueType.Value = SimpleVariableType.[Enum] AndAlso Me.AllowCustomValues.Value) Then
                    operationalState = PropertyOperationState.Enabled
                End If
            End If

            'Refresh UseRange Property Operational state
            SetPropertyOperationalAttribute(UseRange, operationalState)
        End Sub

        Private Sub RefreshMinimumAttributes(ByVal action As AttributeAction)
            RefreshMinimumOperationalAttribute(action)
        End Sub

        ''' <summary>
        ''' There are three outcomes. Disabled applies when the kind has no range, ReadOnly when a
        ''' range is possible but UseRange is off, and Enabled when UseRange is on. Example: Enum
        ''' with AllowCustomValues False gives Disabled whatever UseRange holds.
        ''' </summary>
        Private Sub RefreshMinimumOperationalAttribute(ByVal action As AttributeAction)
            'Retrieve operational state to set for minimum property
            Dim operationalState As PropertyOperationState = PropertyOperationState.Disabled
            If action = AttributeAction.Assign Then
                If Me.SimpleValueType.Value = SimpleVariableType.Numeric OrElse (Me.SimpleValueType.Value = SimpleVariableType.[Enum] AndAlso Me.AllowCustomValues.Value) Then
                    If Me.UseRange.Value Then
                        operationalState = PropertyOperationState.Enabled
                    Else
                        operationalState = PropertyOperationState.ReadOnly
                    End If
                End If
            End If

            'Refresh Minimum Property Operational state
            SetPropertyOperationalAttribute(Minimum, operationalState)
        End Sub

        Private Sub RefreshMaximumAttributes(ByVal action As AttributeAction)
            RefreshMaximumOperationalAttribute(action)
        End Sub

        ''' <summary>
        ''' Follows the same rule as RefreshMinimumOperationalAttribute, so both bounds always share
        ''' one state.
        ''' </summary>
        Private Sub RefreshMaximumOperationalAttribute(ByVal action As AttributeAction)
            'Retrieve operational state to set for maximum property
            Dim operationalState As PropertyOperationState = PropertyOperationState.Disabled
            If action = AttributeAction.Assign Then
                If Me.SimpleValueType.Value = SimpleVariableType.Numeric OrElse (Me.SimpleValueType.Value = SimpleVariableType.[Enum] AndAlso Me.AllowCustomValues.Value) Then
                    If Me.UseRange.Value Then
                        operationalState = PropertyOperationState.Enabled
                    Else
                        operationalState = PropertyOperationState.ReadOnly
                    End If
                End If
            End If

            'Refresh Maximum Property Operational state
            SetPropertyOperationalAttribute(Maximum, operationalState)
        End Sub

        Private Sub RefreshSupportsNullValueAttributes(ByVal action As AttributeAction)
            RefreshSupportsNullValueOperationalAttribute(action)
        End Sub

        ''' <summary>
        ''' Null support is offered only for the numeric kind.
        ''' </summary>
        Private Sub RefreshSupportsNullValueOperationalAttribute(ByVal action As AttributeAction)
            'Retrieve operational state to set for use null property
            Dim operationalState As PropertyOperationState = PropertyOperationState.Disabled
            If action = AttributeAction.Assign Then
                If Me.SimpleValueType.Value = SimpleVariableType.Numeric Then
                    operationalState = PropertyOperationState.Enabled
                End If
            End If

            'Refresh use null Property Operational state
            SetPropertyOperationalAttribute(SupportNullValue, operationalState)
        End Sub

        Private Sub RefreshUseMaxLengthAttributes(ByVal action As AttributeAction)
            RefreshUseMaxLengthOperationalAttribute(action)
        End Sub

        ''' <summary>
        ''' Max length applies only to the string kind; every other kind disables UseMaxLength.
        ''' </summary>
        Private Sub RefreshUseMaxLengthOperationalAttribute(action As Variables.Variable.AttributeAction)
            'Retrieve operational state for use max length property
            Dim operationalState As PropertyOperationState = PropertyOperationState.Disabled
            If action = AttributeAction.Assign Then
                If Me.SimpleValueType.Value = SimpleVariableType.[String] Then
                    operationalState = PropertyOperationState.Enabled
                End If
            End If

            'Refresh MaxLength Property Operational state
            SetPropertyOperationalAttribute(UseMaxLength, operationalState)
        End Sub

        Private Sub RefreshMaxLengthAttributes(ByVal action As AttributeAction)
            RefreshMaxLengthOperationalAttribute(action)
        End Sub

        ''' <summary>
        ''' Example: String with UseMaxLength off gives ReadOnly, so the limit stays visible but
        ''' cannot be edited, while Numeric gives Disabled.
        ''' </summary>
        Private Sub RefreshMaxLengthOperationalAttribute(action As Variables.Variable.AttributeAction)
            'Retrieve operational state for max length property
            Dim operationalState As PropertyOperationState = PropertyOperationState.Disabled
            If action = AttributeAction.Assign Then
                If Me.SimpleValueType.Value = SimpleVariableType.[String] Then
                    If Me.UseMaxLength.Value Then
                        operationalState = PropertyOperationState.Enabled
                    Else
                        operationalState = PropertyOperationState.ReadOnly
                    End If
                End If
            End If

            'Refresh max length Property Operational state
            SetPropertyOperationalAttribute(MaxLength, operationalState)
        End Sub

        Private Sub RefreshUsePrecisionAttributes(ByVal action As AttributeAction)
            RefreshUsePrecisionOperationalAttribute(action)
        End Sub

        ''' <summary>
        ''' Precision settings are offered only for the numeric kind.
        ''' </summary>
        Private Sub RefreshUsePrecisionOperationalAttribute(ByVal action As AttributeAction)
            'Retrieve operational state for use percision property
            Dim operationalState As PropertyOperationState = PropertyOperationState.Disabled
            If action = AttributeAction.Assign Then
                If Me.SimpleValueType.Value = SimpleVariableType.Numeric Then
                    operationalState = PropertyOperationState.Enabled
                End If
            End If

            'Refresh Precision Property Operational state
            SetPropertyOperationalAttribute(UsePrecision, operationalState)
        End Sub


        Private Sub RefreshPrecisionAttributes(ByVal action As AttributeAction)
            RefreshPrecisionOperationalAttribute(action)
        End Sub

        ''' <summary>
        ''' For Numeric, Precision is editable only while UsePrecision is on and read-only
        ''' otherwise; other kinds disable it.
        ''' </summary>
        Private Sub RefreshPrecisionOperationalAttribute(ByVal action As AttributeAction)
            'Retrieve operational state for precision property
            Dim operationalState As PropertyOperationState = PropertyOperationState.Disabled
            If action = AttributeAction.Assign Then
                If Me.SimpleValueType.Value = SimpleVariableType.Numeric Then
                    If Me.UsePrecision.Value Then
                        operationalState = PropertyOperationState.Enabled
                    Else
                        operationalState = PropertyOperationState.ReadOnly
                    End If
                End If
            End If

            'Refresh Precision Property Operational state
            SetPropertyOperationalAttribute(Precision, operationalState)
        End Sub

        Private Sub RefreshUseUnitsAttributes(ByVal action As AttributeAction)
            RefreshUseUnitsOperationalAttribute(action)
        End Sub


        ''' <summary>
        ''' Units are offered only for the numeric kind, in line with the Value property with units
        ''' that is built for numeric types.
        ''' </summary>
        Private Sub RefreshUseUnitsOperationalAttribute(ByVal action As AttributeAction)
            'Retrieve operational state for UseUnits property
            Dim operationalState As PropertyOperationState = PropertyOperationState.Disabled
            If action = AttributeAction.Assign Then
                If Me.SimpleValueType.Value = SimpleVariableType.Numeric Then
                    operationalState = PropertyOperationState.Enabled
                End If
            End If

            'Refresh useunits Property UseUnits
            SetPropertyOperationalAttribute(UseUnits, operationalState)
        End Sub

        Private Sub RefreshUsUnitAttributes(ByVal action As AttributeAction)
            RefreshUsUnitOperationalAttribute(action)
        End Sub

        ''' <summary>
        ''' Uses the same rule as RefreshSiUnitOperationalAttribute, so the US and metric unit
        ''' fields are always enabled, read-only or disabled together.
        ''' </summary>
        Private Sub RefreshUsUnitOperationalAttribute(ByVal action As AttributeAction)
            'Retrieve operational state for usunit property
            Dim operationalState As PropertyOperationState = PropertyOperationState.Disabled
            If action = AttributeAction.Assign Then
                If Me.SimpleValueType.Value = SimpleVariableType.Numeric Then
                    If Me.UseUnits.Value Then
                        operationalState = PropertyOperationState.Enabled
                    Else
                        operationalState = PropertyOperationState.ReadOnly
                    End If
                End If
            End If

            'Refresh Usunit Property UsUnit
            SetPropertyOperationalAttribute(UsUnit, operationalState)
        End Sub

        Private Sub RefreshSiUnitAttributes(ByVal action As AttributeAction)
            RefreshSiUnitOperationalAttribute(action)
        End Sub

        ''' <summary>
        ''' Enabled for Numeric with UseUnits on, read-only for Numeric with it off, and Disabled
        ''' otherwise.
        ''' </summary>
        Private Sub RefreshSiUnitOperationalAttribute(ByVal action As AttributeAction)

            'Retrieve operational state for si unit property
            Dim operationalState As PropertyOperationState = PropertyOperationState.Disabled
            If action = AttributeAction.Assign Then
                If Me.SimpleValueType.Value = SimpleVariableType.Numeric Then
                    If Me.UseUnits.Value Then
                        operationalState = PropertyOperationState.Enabled
                    Else
                        operationalState = PropertyOperationState.ReadOnly
                    End If
                End If
            End If

            'Refresh SiUnit Property SiUnit
            SetPropertyOperationalAttribute(SiUnit, operationalState)
        End Sub

#Region "Value property related"
        ''' <summary>
        ''' Rebuilds the range, precision, enum provider and unit metadata on Value; the max length
        ''' attribute is refreshed only by the UseMaxLength and MaxLength handlers.
        ''' </summary>
        Protected Overridable Sub RefreshValueAttributes(ByVal action As AttributeAction)
            RefreshValueRangeAttribute(action)
            RefreshValuePrecisionAttribute(action)
            RefreshValueEnumProviderAttribute(action)
            RefreshValueUnitAttribute(action)
        End Sub

        ''' <summary>
        ''' Always removes the old attribute first, so a Reset or a non-string kind ends with no
        ''' limit. For example, the String kind with UseMaxLength on and MaxLength 32 puts
        ''' MaxLengthAttribute(32) on Value.
        ''' </summary>
        Private Sub RefreshValueMaxLengthAttribute(ByVal action As AttributeAction)
            'Retrieve the current max length attribute (if any)
            Dim maxLengthAttribute = Value.GetAttribute(Of MaxLengthAttribute)()

            'Remove current max length attribute
            If maxLengthAttribute IsNot Nothing Then
                Value.RemoveAttribute(maxLengthAttribute)
            End If

            If action = AttributeAction.Assign AndAlso Me.SimpleValueType.Value = SimpleVariableType.[String] AndAlso Me.UseMaxLength.Value Then
                'Create new max length attribute based on max length properties
                maxLengthAttribute = New MaxLengthAttribute(MaxLength.Value)
                Value.AddAttribute(maxLengthAttribute)
            End If
        End Sub

        ''' <summary>
        ''' Rebuilds the range on Value from scratch. The numeric kind always gets a range: Minimum
        ''' to Maximum with UseRange on, otherwise the full Single span, and both carry
        ''' SupportNullValue. The enum kind gets Minimum to Maximum only when AllowCustomValues and
        ''' UseRange are both on, and without the null flag. Example: Numeric with UseRange on,
        ''' Minimum 0 and Maximum 100 gives RangeAttribute(0, 100, SupportNullValue).
        ''' </summary>
        Private Sub RefreshValueRangeAttribute(ByVal action As AttributeAction)

            'Retrieve the current range attribute (if any)
            Dim rangeAttribute = Value.GetAttribute(Of RangeAttribute)()

            'Remove current range attribute
            If rangeAttribute IsNot Nothing Then
                Value.RemoveAttribute(rangeAttribute)
            End If

            If action = AttributeAction.Assign Then
                If Me.SimpleValueType.Value = SimpleVariableType.Numeric Then
                    If Me.UseRange.Value Then
                        'Create new range attribute based on range properties
                        rangeAttribute = New RangeAttribute(Minimum.Value, Maximum.Value, SupportNullValue.Value)
                    Else
                        'Create new range attribute based on the Single min and max values
                        rangeAttribute = New RangeAttribute(Single.MinValue, Single.MaxValue, SupportNullValue.Value)
                    End If

                    Value.AddAttribute(rangeAttribute)
                ElseIf (Me.SimpleValueType.Value = SimpleVariableType.[Enum] AndAlso Me.AllowCustomValues.Value AndAlso Me.UseRange.Value) Then
                    'Create new range attribute based on range properties
                    rangeAttribute = New RangeAttribute(Minimum.Value, Maximum.Value)
                    Value.AddAttribute(rangeAttribute)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Precision metadata exists only for the numeric kind with UsePrecision on; for example,
        ''' Precision 2 gives NumericPrecisionAttribute(2).
        ''' </summary>
        Private Sub RefreshValuePrecisionAttribute(ByVal action As AttributeAction)

            'Retrieve the current precision attribute (if any)
            Dim precisionAttribute = Value.GetAttribute(Of NumericPrecisionAttribute)()

            'Remove current precision attribute
            If precisionAttribute IsNot Nothing Then
                Value.RemoveAttribute(precisionAttribute)
            End If

            If action = AttributeAction.Assign AndAlso Me.SimpleValueType.Value = SimpleVariableType.Numeric AndAlso Me.UsePrecision.Value Then
                'Create new precision attribute based on properties

                precisionAttribute = New NumericPrecisionAttribute(Me.Precision.Value)
                Value.AddAttribute(precisionAttribute)
            End If
        End Sub

        ''' <summary>
        ''' Only a Value property with units, as built for numeric types, is touched; for other
        ''' types the call does nothing. The unit comes from SiUnit under Metric and from UsUnit
        ''' under US. Any failed condition, a missing project or another measurement system leaves
        ''' the unit Nothing, which clears the base units.
        ''' </summary>
        Private Sub RefreshValueUnitAttribute(ByVal action As AttributeAction)

            If TypeOf Value Is IPropertyWithUnits Then
                'Retrieve the engineering unit
                Dim engineeringUnit As EngineeringUnits? = Nothing
                If action = AttributeAction.Assign AndAlso Me.SimpleValueType.Value = SimpleVariableType.Numeric AndAlso Me.UseUnits.Value AndAlso Me.Project IsNot Nothing Then
                    'Select unit depending on preferred unit system
                    Select Case Me.Project.MeasurementSystem
                        Case MeasurementSystem.Metric
                            engineeringUnit = Me.SiUnit.Value

                        Case MeasurementSystem.US
                            engineeringUnit = Me.UsUnit.Value
                    End Select
                End If

                'Set unit
                If engineeringUnit Is Nothing Then
                    CType(Value, IPropertyWithUnits).SetBaseUnits(Nothing)
                Else
                    ' UnitsManager turns the EngineeringUnits value into a unit object before it
                    ' is set.
                    CType(Value, IPropertyWithUnits).SetBaseUnits(UnitsManager.GetUnit(engineeringUnit.Value))
                End If
            End If
        End Sub

        ''' <summary>
        ''' Brackets the removal and re-adding in BeginUpdate and EndUpdate on Value, and EndUpdate
        ''' runs in the Finally even when the swap throws.
        ''' </summary>
        Private Sub RefreshValueEnumProviderAttribute(ByVal action As AttributeAction)
            Value.BeginUpdate()
            Try
                'Retrieve the current attribute (if any)
                Dim enumProviderAttribute = Value.GetAttribute(Of CustomEnumProviderAttribute)()

                'Remove current attribute
                If enumProviderAttribute IsNot Nothing Then
                    Value.RemoveAttribute(enumProviderAttribute)
                End If

                If action = AttributeAction.Assign AndAlso Me.SimpleValueType.Value = SimpleVariableType.[Enum] Then
                    ' The provider calls back into OnGetEnumMembers, so the member list is read
                    ' from EnumMembers at query time. The second argument is True when custom
                    ' values are not allowed.
                    enumProviderAttribute = New CustomEnumProviderAttribute(AddressOf OnGetEnumMembers, Not Me.AllowCustomValues.Value)
                    Value.AddAttribute(enumProviderAttribute)
                End If
            Catch ex As Exception
                Throw ex
            Finally
                Value.EndUpdate()
            End Try
        End Sub
#End Region

        Private Sub RefreshEnumMembersAttributes(ByVal action As AttributeAction)
            RefreshEnumMembersOperationalAttribute(action)
        End Sub

        ''' <summary>
        ''' Unlike most settings, EnumMembers is Hidden rather than Disabled for non-enum kinds
        ''' under Assign; only Reset gives Disabled.
        ''' </summary>
        Private Sub RefreshEnumMembersOperationalAttribute(ByVal action As AttributeAction)
            Dim operationalState As PropertyOperationState = PropertyOperationState.Disabled
            If action = AttributeAction.Assign Then
                If Me.SimpleValueType.Value = SimpleVariableType.[Enum] Then

                    operationalState = PropertyOperationState.Enabled
                Else
                    operationalState = PropertyOperationState.Hidden
                End If
            End If

            'Refresh EnumMembers Property Operational state
            SetPropertyOperationalAttribute(EnumMembers, operationalState)
        End Sub

        Private Sub RefreshAllowEditEnumValueAttributes(ByVal action As AttributeAction)
            RefreshAllowEditEnumValueOperationalAttribute(action)
        End Sub

        ''' <summary>
        ''' Follows the same rule as EnumMembers: Enabled for the enum kind, Hidden for the others
        ''' under Assign, and Disabled on Reset.
        ''' </summary>
        Private Sub RefreshAllowEditEnumValueOperationalAttribute(ByVal action As AttributeAction)
            Dim operationalState As PropertyOperationState = PropertyOperationState.Disabled
            If action = AttributeAction.Assign Then
                If Me.SimpleValueType.Value = SimpleVariableType.[Enum] Then

                    operationalState = PropertyOperationState.Enabled
                Else
                    operationalState = PropertyOperationState.Hidden
                End If
            End If

            'Refresh AllowCustomValues Property Operational state
            SetPropertyOperationalAttribute(AllowCustomValues, operationalState)
        End Sub
#End Region

#End Region

#Region "Default values"

        ''' <summary>
        ''' Strings start as String.Empty, and every other type uses ReflectionTools.GetTypeDefault
        ''' for the mapped type. ConvertValue also uses this to replace a Nothing input.
        ''' </summary>
        Public Function GetDefaultValue() As Object
            If GetType(String).IsAssignableFrom(ValueType) Then
                'In order to avoid a null reference exception when initializing a 
                ' property to a string variable, we set an empty string as the default value
                Return String.Empty
            Else
                Return ReflectionTools.GetTypeDefault(ValueType)
            End If
        End Function
#End Region

#Region "Value conversion and validation"

        ''' <summary>
        ''' Validator named by the CustomValidator attribute on Value; it always allows conversion
        ''' and returns the value to be stored.
        ''' </summary>
        Protected Function OnValidateValue(ByVal prop As ObjectProperty, ByVal valueToValidate As Object) As Object
            Return ValidateValue(valueToValidate, True)
        End Function

        ''' <summary>
        ''' Converts first when allowed, then checks the result against ValueType. Nothing is
        ''' rejected only for value types, and any other value must be assignable to the expected
        ''' type. Example with a Single value type: the string 3.5 converts to 3.5F and passes,
        ''' while abc fails conversion, stays a string and is rejected.
        ''' </summary>
        Private Function ValidateValue(ByVal valueToValidate As Object, ByVal allowConversion As Boolean) As Object
            If allowConversion Then
                ' The same variable is passed as both source and ByRef target, so it is
                ' overwritten only when conversion succeeds; a failure leaves the original value
                ' for the type check to reject.
                TryConvertValue(valueToValidate, valueToValidate)
            End If

            Dim expectedType As Type = Me.ValueType
            'Validate the data type
            If valueToValidate Is Nothing Then
                If expectedType.IsValueType Then
                    Throw New InvalidOperationException($"{Me.Name.Value} value cannot be null")
                End If
            Else
                Dim receivedType As Type = valueToValidate.GetType()
                ' IsAssignableFrom accepts only the exact type or a subtype, so no numeric
                ' widening happens here; any widening has to come from ConvertValue.
                If Not expectedType.IsAssignableFrom(receivedType) Then
                    Throw New InvalidOperationException($"{Me.Name.Value} value is not compatible with {receivedType.FullName} data type.")
                End If
            End If

            Return valueToValidate
        End Function

        ''' <summary>
        ''' Catches any conversion exception and reports it as False, leaving convertedValue
        ''' unchanged.
        ''' </summary>
        Private Function TryConvertValue(ByVal valueToConvert As Object, ByRef convertedValue As Object) As Boolean
            Try
                convertedValue = ConvertValue(valueToConvert)
            Catch ex As Exception
                Return False
            End Try

            Return True
        End Function

        ''' <summary>
        ''' Returns the input unchanged when it already fits the expected type. IConvertible inputs
        ''' are converted with the invariant culture, so 1.5 parses with a dot whatever the locale.
        ''' Nothing is mapped to the default value, and anything else is passed through for
        ''' ValidateValue to reject.
        ''' </summary>
        Private Function ConvertValue(ByVal valueToConvert As Object) As Object
            If valueToConvert IsNot Nothing Then
                Dim srcType As Type = valueToConvert.GetType()
                Dim expectedType As Type = Me.ValueType
                If expectedType.IsAssignableFrom(srcType) Then
                    Return valueToConvert
                ElseIf GetType(IConvertible).IsAssignableFrom(srcType) Then
                    ' ToType throws for impossible conversions, such as an out-of-range number
                    ' into Byte or unparsable text, and TryConvertValue catches that.
                    Return CType(valueToConvert, IConvertible).ToType(expectedType, System.Globalization.CultureInfo.InvariantCulture)
                End If
            Else
                ' A Nothing input becomes the type's default, so the null check in ValidateValue
                ' only sees Nothing when the default itself is Nothing.
                Return GetDefaultValue()
            End If
            Return valueToConvert
        End Function

#End Region

#Region "Enum member functions"


        ''' <summary>
        ''' Lists the SimpleVariableType members with their description texts for the kind selector,
        ''' leaving out the member whose value is -1.
        ''' </summary>
        Protected Overridable Function OnQuerySimpleValueType(ByVal prop As ObjectProperty) As List(Of PropertyEnumMember)

            Dim result As List(Of PropertyEnumMember) = New List(Of PropertyEnumMember)

            For Each de As KeyValuePair(Of Long, String) In EnumTools.GetEnumMembersUsingDescription(GetType(SimpleVariableType))
                If de.Key <> -1 Then
                    result.Add(New PropertyEnumMember(de.Key, de.Value))
                End If
            Next
            Return result
        End Function

        ''' <summary>
        ''' Builds the choice list for Value from EnumMembers on each query, pairing each member's
        ''' number with its name in collection order.
        ''' </summary>
        Private Function OnGetEnumMembers(ByVal prop As ObjectProperty) As List(Of PropertyEnumMember)
            Dim result As List(Of PropertyEnumMember) = New List(Of PropertyEnumMember)

            For Each e As VariableEnumMember In Me.EnumMembers.Value
                result.Add(New PropertyEnumMember(e.Value.Value, e.Name.Value))
            Next

            Return result
        End Function

        ''' <summary>
        ''' The numeric kind is shown with group separators and up to Precision decimals. With
        ''' Precision 4 the format becomes {0:#,0.####}, so 1234.25 prints as 1,234.25 under a
        ''' culture that uses comma grouping. Other kinds use the value's own text, and Nothing
        ''' gives an empty string.
        ''' </summary>
        Public Overrides Function ToString() As String
            If SimpleValueType.Value = SimpleVariableType.Numeric Then
                Dim singVal As Single = CSng(Me.Value.Value)
                Return String.Format("{0:#,0." & New String("#"c, Me.Precision.Value) & "}", Me.Value.Value)

            ElseIf Me.Value.Value IsNot Nothing Then
                Return Me.Value.Value.ToString()
            Else
                Return String.Empty
            End If

        End Function
#End Region

#Region "AddEnumMemberToCollection method - used by the editor"
        ''' <summary>
        ''' Editor entry point for adding an enum member at index. It holds ManualChange True so the
        ''' collection's Inserted handler skips its own refresh, refreshes the enum provider itself
        ''' after inserting, and restores the earlier ManualChange value afterward.
        ''' </summary>
        Protected Sub AddEnumMemberToCollection(ByVal prop As ObjectProperty, ByVal elementType As Type, ByVal index As Integer)
            Dim previousManualChange As Boolean = ManualChange
            ManualChange = True
            Try
                'Create a new enum member
                Dim newEnumValue As Integer = If(Me.EnumMembers.Value.Count > 0 AndAlso index > 0, GetNextEnumValue(CInt(If(Single.IsNaN(Me.EnumMembers.Value(index - 1).Value.Value), index, Me.EnumMembers.Value(index - 1).Value.Value + 1))), GetNextEnumValue(index))
                Dim newEnumMember As New VariableEnumMember("Member" & newEnumValue, newEnumValue)

                'Add or insert the newly created enum member in the list of enum members of the variable
                Me.EnumMembers.Value.Insert(index, newEnumMember)

                'Refresh attributes
                RefreshValueEnumProviderAttribute(AttributeAction.Assign)

            Finally
                ManualChange = previousManualChange
            End Try
        End Sub

        ''' <summary>
        ''' Probes upward one number at a time from the suggestion until IsEnumValueAvailable finds
        ''' a free one; each step scans all members again.
        ''' </summary>
        Private Function GetNextEnumValue(ByVal suggestedValue As Integer) As Integer
            'Initialize the value to return
            Dim newEnumValue As Integer = suggestedValue

            While Not IsEnumValueAvailable(newEnumValue)
                newEnumValue += 1
            End While
            Return newEnumValue
        End Function

        ''' <summary>
        ''' Compares each member's stored value with the candidate, and a match anywhere makes the
        ''' candidate unavailable.
        ''' </summary>
        Private Function IsEnumValueAvailable(ByVal enumValue As Integer) As Boolean
            For Each em As VariableEnumMember In Me.EnumMembers.Value
                If em.Value.Value = enumValue Then
                    Return False
                End If
            Next

            Return True
        End Function
#End Region

#Region " Private Utility Functions "
        ''' <summary>
        ''' Walks the Owner chain upward and returns True at the first owner that is an
        ''' IVariableComponent. It returns False as soon as an owner is neither that nor another
        ''' IOwnedObject, which includes a Nothing owner.
        ''' </summary>
        Public Shared Function IsVariableComponentDescendant(ByVal value As IOwnedObject) As Boolean
            If TypeOf value.Owner Is IVariableComponent Then
                Return True
            ElseIf TypeOf value.Owner Is IOwnedObject Then
                Return IsVariableComponentDescendant(CType(value.Owner, IOwnedObject))
            Else
                Return False
            End If
        End Function

#End Region

    End Class
End Namespace
