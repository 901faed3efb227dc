' Keeps a reference to one smart-sense value by its index in a SmartSenseValueManager, limited to
' values of a required type and a fitting category, and by default only to visible, dynamic ones.
' SetValueManager attaches a manager: it subscribes to the manager's add, property-change and
' remove events and moves the index's acquire/release from the old manager to the new one. While
' reference management is enabled, changes to the index or to the enabled flag release the old
' index and acquire the new one, and GetValue resolves the index through the manager. The index's
' dropdown is built by OnQueryValueEnumeration and re-enabled through
' UpdateValueIndexCustomEnumProviderAttribute whenever a relevant value changes. ManualChange
' keeps this holder from reacting to property changes raised by its own updates.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense.Template
Imports Braretix.Network.Data
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties

Namespace Configuration.IP.SmartSense

    <Serializable>
    <ObjectXmlWriter(GetType(SmartSenseValueHolderXmlWriter))>
    Public Class SmartSenseValueHolder
        Inherits Braretix.Shared.Properties.Component
        Implements ISmartSenseValueUser
        Implements ISmartSenseReferenceHolder

        ''' <summary>
        ''' Name of the protected method that the custom enum provider attribute calls by name to
        ''' list choices; renaming OnQueryValueEnumeration without changing this string breaks the
        ''' dropdown.
        ''' </summary>
        Private Const ValueQueryEnumerationMethod As String = "OnQueryValueEnumeration"
        ''' <summary>
        ''' Index that means no value is chosen; it is the default of the index property, and the
        ''' code here never passes it to AcquireValue or ReleaseValue.
        ''' </summary>
        Public Const UnspecifiedValueIndex As Integer = -1

        ''' <summary>
        ''' Neither field is serialized, so after deserialization ManualChange starts False and the
        ''' manager stays Nothing until SetValueManager is called again.
        ''' </summary>
        <NonSerialized()>
        Private m_ManualChange As Boolean
        <NonSerialized()>
        Private m_ValueManager As SmartSenseValueManager

#Region "Public Properties"

        ''' <summary>
        ''' Explicit interface member, so ISmartSenseValueUser.Name reports the owning entity's name
        ''' instead of this component's own Name property.
        ''' </summary>
        Private Overloads ReadOnly Property ISmartSenseValueUser_Name As String Implements ISmartSenseValueUser.Name
            Get
                Return GetUserEntityName()
            End Get
        End Property

        ''' <summary>
        ''' Overridden only to attach the attributes above; the property object comes unchanged from
        ''' the base class.
        ''' </summary>
        <OperationalAttribute(False, PropertyOperationState.All)>
        <XmlVisibleAttribute(False)>
        Public Overloads Overrides ReadOnly Property Name As GenericProperty(Of String)
            Get
                Return MyBase.Name
            End Get
        End Property

        <Browsable(False)>
        <ReadOnlyPropertyAttribute(True)>
        <XmlVisibleAttribute(False)>
        Public ReadOnly Property ValueType As GenericProperty(Of SmartSenseValueType)
            Get
                ' Each typed accessor looks up its property by the string key registered in
                ' InitializeProperties, so the two spellings must match.
                Return CType(Properties("ValueType"), GenericProperty(Of SmartSenseValueType))
            End Get
        End Property

        <Browsable(False)>
        <ReadOnlyPropertyAttribute(True)>
        <XmlVisibleAttribute(False)>
        <DefaultValue(0)>
        Public ReadOnly Property ValueCategory As GenericProperty(Of SmartSenseCategory)
            Get
                Return CType(Properties("ValueCategory"), GenericProperty(Of SmartSenseCategory))
            End Get
        End Property

        <Browsable(False)>
        <ReadOnlyPropertyAttribute(True)>
        <XmlVisibleAttribute(False)>
        <DefaultValue(False)>
        Public ReadOnly Property CanUseInvisibleValue As GenericProperty(Of Boolean)
            Get
                Return CType(Properties("CanUseInvisibleValue"), GenericProperty(Of Boolean))
            End Get
        End Property

        <Browsable(False)>
        <XmlVisibleAttribute(False)>
        <DefaultValue(False)>
        Public ReadOnly Property CanUseStaticValue As GenericProperty(Of Boolean)
            Get
                ' No constructor sets this flag, so it keeps its False default unless set
                ' elsewhere, and IsValueSelectable then admits only dynamic values.
                Return CType(Properties("CanUseStaticValue"), GenericProperty(Of Boolean))
            End Get
        End Property

        ''' <summary>
        ''' Exposed as Value but stored under the key ValueIndex; the attribute here starts with its
        ''' enable flag False and is replaced at run time by
        ''' UpdateValueIndexCustomEnumProviderAttribute.
        ''' </summary>
        <Category("Value")>
        <DisplayName("Value")>
        <DefaultValue(SmartSenseValueHolder.UnspecifiedValueIndex)>
        <BindableProperty(False)>
        <CustomEnumProviderAttribute(ValueQueryEnumerationMethod, False, False)>
        Public ReadOnly Property ReferenceIndexProperty As GenericProperty(Of Integer) Implements ISmartSenseReferenceHolder.ReferenceIndexProperty
            Get
                Return CType(Properties("ValueIndex"), GenericProperty(Of Integer))
            End Get
        End Property

        ''' <summary>
        ''' When True the chosen index is held through AcquireValue/ReleaseValue and GetValue
        ''' resolves it; when False the index is only a number and GetValue returns Nothing.
        ''' </summary>
        <Browsable(False)>
        <CancellableAttribute(False)>
        <DefaultValue(True)>
        Public ReadOnly Property ReferenceManagementEnabledProperty As GenericProperty(Of Boolean) Implements ISmartSenseReferenceHolder.ReferenceManagementEnabledProperty
            Get
                Return CType(Properties("ValueManagementEnabled"), GenericProperty(Of Boolean))
            End Get
        End Property

        ''' <summary>
        ''' GetValueTemplate picks between this name and the US one by the project's measurement
        ''' system; the five-argument constructor passes the same name for both.
        ''' </summary>
        <Browsable(False)>
        <ReadOnlyPropertyAttribute(True)>
        <DefaultValue("")>
        Public ReadOnly Property ValueTemplateNameMetric As GenericProperty(Of String)
            Get
                Return CType(Properties("ValueTemplateNameMetric"), GenericProperty(Of String))
            End Get
        End Property

        <Browsable(False)>
        <ReadOnlyPropertyAttribute(True)>
        <DefaultValue("")>
        Public ReadOnly Property ValueTemplateNameUS As GenericProperty(Of String)
            Get
                Return CType(Properties("ValueTemplateNameUS"), GenericProperty(Of String))
            End Get
        End Property

        ''' <summary>
        ''' True while this holder applies its own reaction to a change, so ShouldHandleChange
        ''' ignores the property changes that work raises.
        ''' </summary>
        Protected Property ManualChange As Boolean
            Get
                Return m_ManualChange
            End Get
            Set(value As Boolean)
                m_ManualChange = value
            End Set
        End Property

        Public ReadOnly Property ValueManager As SmartSenseValueManager
            Get
                Return m_ValueManager
            End Get
        End Property

        Public ReadOnly Property IsComputingConfigurationCrcData As Boolean
            Get
                ' With no owner implementing the provider interface the answer is False.
                Dim provider As ISmartSenseConfigurationCrcDataProvider = Me.NearestOwner(Of ISmartSenseConfigurationCrcDataProvider)()
                Return If(provider Is Nothing, False, provider.IsComputingConfigurationCrcData)
            End Get
        End Property

#End Region

#Region "Events"

        Public Event ValueCreated As ValueCreatedEventHandler

#End Region

#Region "Constructors"

        ''' <summary>
        ''' The shorter constructors chain to the full one, defaulting to category Unspecified, no
        ''' invisible values and empty template names.
        ''' </summary>
        Public Sub New(name As String, valueType As SmartSenseValueType)
            Me.New(name, valueType, SmartSenseCategory.Unspecified)
        End Sub

        Public Sub New(name As String, valueType As SmartSenseValueType, valueCategory As SmartSenseCategory)
            Me.New(name, valueType, valueCategory, False)
        End Sub

        Public Sub New(name As String, valueType As SmartSenseValueType, valueCategory As SmartSenseCategory, canUseInvisibleValue As Boolean)
            Me.New(name, valueType, valueCategory, canUseInvisibleValue, String.Empty)
        End Sub

        Public Sub New(name As String, valueType As SmartSenseValueType, valueCategory As SmartSenseCategory, canUseInvisibleValue As Boolean, valueTemplateName As String)
            Me.New(name, valueType, valueCategory, canUseInvisibleValue, valueTemplateName, valueTemplateName)
        End Sub

        ''' <summary>
        ''' The property objects written here are the ones registered in InitializeProperties under
        ''' the keys the accessors read.
        ''' </summary>
        Public Sub New(name As String, valueType As SmartSenseValueType, valueCategory As SmartSenseCategory, canUseInvisibleValue As Boolean, valueTemplateNameMetric As String, valueTemplateNameUs As String)
            MyBase.New(name)
            Me.ValueType.FastSetValue(valueType)
            Me.ValueCategory.FastSetValue(valueCategory)
            Me.CanUseInvisibleValue.FastSetValue(canUseInvisibleValue)
            Me.ValueTemplateNameMetric.FastSetValue(valueTemplateNameMetric)
            Me.ValueTemplateNameUS.FastSetValue(valueTemplateNameUs)
        End Sub

        ''' <summary>
        ''' Deserialization constructor; the non-serialized manager stays Nothing until
        ''' SetValueManager is called.
        ''' </summary>
        Public Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region "Protected Methods"

        ''' <summary>
        ''' Raised by CreateValue after any template has been applied to the new value.
        ''' </summary>
        Protected Overridable Sub OnValueCreated(e As SmartSenseValueEventArgs)
            RaiseEvent ValueCreated(Me, e)
        End Sub

#End Region

#Region "Initialization"

        ''' <summary>
        ''' Registers the eight properties under the keys the typed accessors look up; adding a
        ''' property needs both an entry here and a matching accessor.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()
            AddProperty(New GenericProperty(Of SmartSenseValueType)(Me, "ValueType"))
            AddProperty(New GenericProperty(Of SmartSenseCategory)(Me, "ValueCategory"))
            AddProperty(New GenericProperty(Of Boolean)(Me, "CanUseInvisibleValue"))
            AddProperty(New GenericProperty(Of Boolean)(Me, "CanUseStaticValue"))
            AddProperty(New GenericProperty(Of Integer)(Me, "ValueIndex"))
            AddProperty(New GenericProperty(Of Boolean)(Me, "ValueManagementEnabled"))
            AddProperty(New GenericProperty(Of String)(Me, "ValueTemplateNameMetric"))
            AddProperty(New GenericProperty(Of String)(Me, "ValueTemplateNameUS"))
        End Sub

#End Region

#Region "Event Handlers"

        ''' <summary>
        ''' Passing the current manager again returns early, so handlers are not subscribed twice
        ''' and the index is not acquired a second time.
        ''' </summary>
        Public Sub SetValueManager(valueManager As SmartSenseValueManager)
            'Filter same
            If m_ValueManager Is valueManager Then
                Return
            End If
            Dim oldValueManager As SmartSenseValueManager = m_ValueManager
            m_ValueManager = valueManager
            OnValueManagerChanged(oldValueManager, valueManager)
        End Sub

        ''' <summary>
        ''' Order matters: unsubscribe from the old manager, subscribe to the new one, move the
        ''' acquired index, then refresh the enum attribute so its enabled flag reflects whether a
        ''' manager is present. Example: moving from manager A to B with management on and index 3
        ''' releases 3 in A and acquires 3 in B.
        ''' </summary>
        Protected Overridable Sub OnValueManagerChanged(oldValueManager As SmartSenseValueManager, newValueManager As SmartSenseValueManager)
            If oldValueManager IsNot Nothing Then
                RemoveHandler oldValueManager.ValueAdded, AddressOf OnValueAdded
                RemoveHandler oldValueManager.ValuePropertyChanged, AddressOf OnValuePropertyChanged
                RemoveHandler oldValueManager.ValueRemoved, AddressOf OnValueRemoved
            End If

            If newValueManager IsNot Nothing Then
                AddHandler newValueManager.ValueAdded, AddressOf OnValueAdded
                AddHandler newValueManager.ValuePropertyChanged, AddressOf OnValuePropertyChanged
                AddHandler newValueManager.ValueRemoved, AddressOf OnValueRemoved
            End If

            ReleaseAndAcquireValue(oldValueManager, newValueManager)
            UpdateValueIndexCustomEnumProviderAttribute()
        End Sub

        Private Sub ReleaseAndAcquireValue(oldValueManager As SmartSenseValueManager, newValueManager As SmartSenseValueManager)
            ' Skipped when management is off or nothing is chosen, in line with only managed, set
            ' indices ever being acquired.
            If ReferenceManagementEnabledProperty.Value AndAlso ReferenceIndexProperty.Value <> UnspecifiedValueIndex Then
                If oldValueManager IsNot Nothing Then
                    oldValueManager.ReleaseValue(ReferenceIndexProperty.Value, Me)
                End If
                If newValueManager IsNot Nothing Then
                    newValueManager.AcquireValue(ReferenceIndexProperty.Value, Me)
                End If
            End If
        End Sub

        Protected Overridable Sub OnValueAdded(sender As Object, e As SmartSenseValueEventArgs)
            HandleValueAdded(e)
        End Sub

        ''' <summary>
        ''' Only root events that actually changed a value are handled, and the cases are tried in
        ''' order with the first match winning. ManualChange stays True throughout so
        ''' ShouldHandleChange ignores changes caused here, and Finally restores it even if a
        ''' handler throws. Unit changes are checked only on numeric values, and changes to any
        ''' other property are ignored.
        ''' </summary>
        Protected Overridable Sub OnValuePropertyChanged(sender As Object, e As SmartSenseValuePropertyChangedEventArgs)
            If e.RootEvent.ValueChanged Then
                m_ManualChange = True
                Try
                    Select Case True
                        Case e.RootEvent.Property Is e.Value.Name
                            HandleValueNameChange(e)
                        Case e.RootEvent.Property Is e.Value.Category
                            HandleValueCategoryChange(e)
                        Case TypeOf e.Value Is SmartSenseNumericValue AndAlso e.RootEvent.Property Is CType(e.Value, SmartSenseNumericValue).Unit
                            HandleValueUnitChange(e)
                    End Select
                Finally
                    m_ManualChange = False
                End Try
            End If
        End Sub

        Protected Overridable Sub OnValueRemoved(sender As Object, e As SmartSenseValueEventArgs)
            HandleValueRemoved(e)
        End Sub

        Private Sub HandleValueAdded(e As SmartSenseValueEventArgs)
            ' With management off an added value is ignored; with it on, only a value passing
            ' IsValueRelevant re-enables the dropdown.
            Dim valueRelevant As Boolean = If(ReferenceManagementEnabledProperty.Value = True, IsValueRelevant(e.Value), False)
            If valueRelevant Then
                UpdateValueIndexCustomEnumProviderAttribute()
            End If
        End Sub

        Private Sub HandleValueRemoved(e As SmartSenseValueEventArgs)
            ' With management off, the removal matters only if the removed value's index is the
            ' chosen one; the index is then reset to its default (Unspecified) and saved. With
            ' management on, the index is not reset here.
            Dim valueRelevant As Boolean = If(ReferenceManagementEnabledProperty.Value = True, IsValueRelevant(e.Value), IsValueIndexSelected(e.Value.Index))
            If valueRelevant Then

                UpdateValueIndexCustomEnumProviderAttribute()

                'The value removed was my value, reset the Index.
                If Not ReferenceManagementEnabledProperty.Value Then
                    Me.ReferenceIndexProperty.ResetToDefault()
                    Me.ReferenceIndexProperty.Save()
                End If
            End If
        End Sub

        ''' <summary>
        ''' With management on, a renamed value matters when its type matches and either its
        ''' category fits or it is the chosen value; with management off, only the chosen value
        ''' matters.
        ''' </summary>
        Private Sub HandleValueNameChange(e As SmartSenseValuePropertyChangedEventArgs)
            Dim valueRelevant As Boolean
            If ReferenceManagementEnabledProperty.Value = True Then
                Select Case True
                    Case IsValueTypeRelevant(e.Value.Type) = False
                        valueRelevant = False
                    Case IsValueCategoryRelevant(e.Value.Category.Value) = True
                        valueRelevant = True
                    Case IsValueIndexSelected(e.Value.Index) = True
                        valueRelevant = True
                    Case Else
                        valueRelevant = False
                End Select
            Else
                valueRelevant = IsValueIndexSelected(e.Value.Index)
            End If

            If valueRelevant Then
                UpdateValueIndexCustomEnumProviderAttribute()
            End If
        End Sub

        ''' <summary>
        ''' Both the old and the new category are tested, because a value moving into or out of this
        ''' holder's category changes the list. Example: holder category A and a value moving from A
        ''' to B matches on the old category and triggers a refresh.
        ''' </summary>
        Private Sub HandleValueCategoryChange(e As SmartSenseValuePropertyChangedEventArgs)
            Dim valueRelevant As Boolean
            If ReferenceManagementEnabledProperty.Value = True Then
                Select Case True
                    Case IsValueTypeRelevant(e.Value.Type) = False
                        valueRelevant = False
                    Case IsValueCategoryRelevant(CType(e.OldValue, SmartSenseCategory)) = True
                        valueRelevant = True
                    Case IsValueCategoryRelevant(CType(e.NewValue, SmartSenseCategory)) = True
                        valueRelevant = True
                    Case IsValueIndexSelected(e.Value.Index) = True
                        valueRelevant = True
                    Case Else
                        valueRelevant = False
                End Select
            Else
                valueRelevant = IsValueIndexSelected(e.Value.Index)
            End If

            If valueRelevant Then
                UpdateValueIndexCustomEnumProviderAttribute()
            End If
        End Sub

        Private Sub HandleValueUnitChange(e As SmartSenseValuePropertyChangedEventArgs)
            ' A unit change on the chosen value is passed on as a property change of this holder,
            ' so listeners see the referenced value's unit change.
            If IsValueIndexSelected(e.Value.Index) Then
                NotifyPropertyValueChanged(e.Property, e)
            End If
        End Sub

        ''' <summary>
        ''' Checks run in order: Nothing, not selectable or wrong type gives False; a fitting
        ''' category gives True; otherwise the value counts only if it is the chosen one. Example: a
        ''' holder of category Unspecified accepts every selectable value of its type.
        ''' </summary>
        Public Function IsValueRelevant(value As SmartSenseValue) As Boolean

            If value Is Nothing Then Return False

            Select Case True

                Case IsValueSelectable(value) = False
                    Return False
                Case IsValueTypeRelevant(value.Type) = False
                    Return False
                Case IsValueCategoryRelevant(value.Category.Value) = True
                    Return True
                Case IsValueIndexSelected(value.Index) = True
                    Return True
                Case Else
                    Return False
            End Select
        End Function

        Private Function IsValueSelectable(value As SmartSenseValue) As Boolean
            ' With both flags False, which is the default, a value must be both visible to the
            ' user and dynamic.
            Return (Me.CanUseInvisibleValue.Value OrElse value.IsVisibleToUser) AndAlso (Me.CanUseStaticValue.Value OrElse value.IsDynamic)
        End Function

        Private Function IsValueTypeRelevant(candidateType As SmartSenseValueType) As Boolean
            Return Me.ValueType.Value = candidateType
        End Function

        Private Function IsValueCategoryRelevant(candidateCategory As SmartSenseCategory) As Boolean
            ' Unspecified acts as a wildcard on either side: a holder with Unspecified accepts any
            ' category, and a value with Unspecified fits any holder.
            Return Me.ValueCategory.Value = SmartSenseCategory.Unspecified OrElse
                Me.ValueCategory.Value = candidateCategory OrElse
                candidateCategory = SmartSenseCategory.Unspecified
        End Function

        Private Function IsValueIndexSelected(valueIndex As Integer) As Boolean
            Return Me.ReferenceIndexProperty.Value = valueIndex
        End Function

        Protected Overridable Function GetUserEntityName() As String
            Dim parentEntity As ISmartSenseEntity = Me.NearestOwner(Of ISmartSenseEntity)()
            ' Empty string when no owner implements ISmartSenseEntity.
            Return If(parentEntity Is Nothing, String.Empty, parentEntity.Name)
        End Function

        Public Function GetValueTemplate() As SmartSenseValueTemplate
            ' The metric name is used when there is no manager or project, and for any measurement
            ' system other than Metric or Us.
            If Me.ValueManager IsNot Nothing AndAlso Me.ValueManager.Project IsNot Nothing Then
                Select Case Me.ValueManager.Project.MeasurementSystem
                    Case MeasurementSystem.Metric
                        Return SmartSenseValueTemplateManager.GetValueTemplate(Me.ValueTemplateNameMetric.Value)
                    Case MeasurementSystem.Us
                        Return SmartSenseValueTemplateManager.GetValueTemplate(Me.ValueTemplateNameUS.Value)
                End Select
            End If
            Return SmartSenseValueTemplateManager.GetValueTemplate(Me.ValueTemplateNameMetric.Value)
        End Function

        Private Function ISmartSenseReferenceHolder_GetReference() As Object Implements ISmartSenseReferenceHolder.GetReference
            Return GetValue()
        End Function

        Public Function GetValue() As SmartSenseValue Implements ISmartSenseValueUser.GetValue
            ' Returns Nothing when there is no manager, when management is off or when nothing is
            ' chosen, so an unmanaged index never resolves to a value.
            If Me.ValueManager Is Nothing OrElse Not Me.ReferenceManagementEnabledProperty.Value OrElse Me.ReferenceIndexProperty.Value = UnspecifiedValueIndex Then
                Return Nothing
            End If

            Return Me.ValueManager.GetValue(Me.ReferenceIndexProperty.Value)
        End Function

        Public Function GetValue(Of T As SmartSenseValue)() As T
            Dim currentValue As SmartSenseValue = GetValue()
            ' Nothing when there is no current value or it is not a T.
            Return If(TypeOf currentValue Is T, DirectCast(currentValue, T), Nothing)
        End Function

        ''' <summary>
        ''' Returns Nothing if there is no manager or the manager creates nothing. A template is
        ''' applied only when one is found by name, and ValueCreated fires after that. The new value
        ''' is not chosen here; the index is left unchanged.
        ''' </summary>
        Public Function CreateValue() As SmartSenseValue

            If Me.ValueManager Is Nothing Then
                Return Nothing
            End If

            Dim value As SmartSenseValue = Me.ValueManager.CreateValue(Me.ValueType.Value, Me.ValueCategory.Value)
            If value Is Nothing Then
                Return Nothing
            End If
            Dim template As SmartSenseValueTemplate = GetValueTemplate()
            If template IsNot Nothing Then
                Me.ValueManager.ApplyTemplate(value, template)
            End If
            OnValueCreated(New SmartSenseValueEventArgs(value))
            Return value

        End Function

        ''' <summary>
        ''' Lists every relevant value of this holder's type as index/name pairs. When management is
        ''' off or there is no manager, a placeholder keeps the current choice visible: a
        ''' blank-named entry for a chosen index that is not listed, or "&lt;No value&gt;" when
        ''' nothing is chosen. Example: an unmanaged index 7 with no listed value 7 adds the entry
        ''' (7, " ").
        ''' </summary>
        Protected Function OnQueryValueEnumeration(prop As ObjectProperty) As List(Of PropertyEnumMember)
            Dim returnList As List(Of PropertyEnumMember) = New List(Of PropertyEnumMember)()
            Dim containsChosenValue As Boolean = False
            If Me.ValueManager IsNot Nothing Then
                For Each value As SmartSenseValue In Me.ValueManager.GetValues(Me.ValueType.Value)
                    If Not IsValueRelevant(value) Then
                        Continue For
                    End If

                    returnList.Add(New PropertyEnumMember(value.Index, value.Name.Value))
                    If Me.ReferenceIndexProperty.Value = value.Index Then
                        containsChosenValue = True
                    End If
                Next
            End If

            If Not Me.ReferenceManagementEnabledProperty.Value OrElse Me.ValueManager Is Nothing Then
                If Not containsChosenValue Then
                    If Me.ReferenceIndexProperty.Value <> UnspecifiedValueIndex Then
                        returnList.Add(New PropertyEnumMember(Me.ReferenceIndexProperty.Value, " "))
                    Else
                        returnList.Add(New PropertyEnumMember(SmartSenseValueHolder.UnspecifiedValueIndex, "<No value>"))
                    End If
                End If
            End If

            Return returnList
        End Function

        ''' <summary>
        ''' Skips changes made while this holder is already reacting, changes whose root old and new
        ''' values are equal, and changes made during deserialization.
        ''' </summary>
        Private Function ShouldHandleChange(e As PropertyValueChangedEventArgs) As Boolean
            If ManualChange Then
                'We are already processing this change...
                Return False
            ElseIf Object.Equals(e.RootEvent.OldValue, e.RootEvent.NewValue) Then
                'No change...
                Return False
            ElseIf Me.InDeserializationProcess Then
                Return False
            Else
                Return True
            End If
        End Function

        Protected Overrides Sub OnPropertyChanged(e As PropertyValueChangedEventArgs)
            If ShouldHandleChange(e) Then
                ManualChange = True
                Try
                    Select Case True

                        Case e.Property Is ReferenceIndexProperty
                            OnValueIndexValueChanged(e)

                        Case e.Property Is ReferenceManagementEnabledProperty
                            OnValueManagementEnabledChanged(e)
                    End Select
                Finally
                    ManualChange = False
                End Try
            End If
            ' The base handler runs every time, even when this holder skips its own reaction.
            MyBase.OnPropertyChanged(e)
        End Sub

        Private Sub OnValueIndexValueChanged(e As PropertyValueChangedEventArgs)
            ' Acquisition follows the index only when it is managed and a manager is attached, and
            ' Unspecified on either side is skipped. Example: 2 to 5 releases 2 and acquires 5; -1
            ' to 5 only acquires 5.
            If Me.ReferenceManagementEnabledProperty.Value AndAlso Me.ValueManager IsNot Nothing Then
                'Manage usage acquisition-releasing
                If e.OldValue <> UnspecifiedValueIndex Then
                    Me.ValueManager.ReleaseValue(CInt(e.OldValue), Me)
                End If
                If e.NewValue <> UnspecifiedValueIndex Then
                    Me.ValueManager.AcquireValue(CInt(e.NewValue), Me)
                End If
            End If
        End Sub

        Private Sub OnValueManagementEnabledChanged(e As PropertyValueChangedEventArgs)
            ' Turning management on acquires the current index and turning it off releases it; the
            ' attribute is refreshed in either case so the dropdown's enabled state follows the
            ' flag.
            If Me.ValueManager IsNot Nothing AndAlso Me.ReferenceIndexProperty.Value <> UnspecifiedValueIndex Then
                If Me.ReferenceManagementEnabledProperty.Value Then
                    Me.ValueManager.AcquireValue(Me.ReferenceIndexProperty.Value, Me)
                Else
                    Me.ValueManager.ReleaseValue(Me.ReferenceIndexProperty.Value, Me)
                End If
            End If
            UpdateValueIndexCustomEnumProviderAttribute()
        End Sub

        Private Sub UpdateValueIndexCustomEnumProviderAttribute()
            ' Replaces the attribute on the index property; the enum provider is enabled only when
            ' management is on and a manager is attached.
            Dim enabled As Boolean = Me.ReferenceManagementEnabledProperty.Value AndAlso Me.ValueManager IsNot Nothing
            ReferenceIndexProperty.AddAttribute(New CustomEnumProviderAttribute(ValueQueryEnumerationMethod, False, enabled))
        End Sub

#End Region

        ''' <summary>
        ''' Handler signature for ValueCreated; the arguments carry the newly created value.
        ''' </summary>
        Public Delegate Sub ValueCreatedEventHandler(sender As Object, e As SmartSenseValueEventArgs)
    End Class

End Namespace
