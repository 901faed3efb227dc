Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Info.IP.SmartSense
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Encryption
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Serialization
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Tools
Imports System.ComponentModel
Imports System.Reflection
Imports System.Runtime.Serialization
Imports System.Security.Cryptography
Imports System.Text
Imports System.Xml


Namespace Configuration.IP.SmartSense

    ''' <summary>
    ''' Defines an abstract SmartSense value.
    ''' </summary>
    <Serializable(),
    Braretix.Shared.Properties.XmlElementName("Value"),
    ObjectXmlWriter(GetType(SmartSenseValueXmlWriter))>
    Public MustInherit Class SmartSenseValue
        Inherits SmartSenseComponentEntity
        Implements ISmartSenseValueManagerProvider
        Implements ISmartSenseConfigurationCrcDataProvider

#Region "- Constant -"

        ''' <summary>
        ''' This must match the DefaultValue attribute on Name, which refers to this constant.
        ''' </summary>
        Public Const DefaultValueName As String = "New Value"

#End Region

#Region "- Types -"

#Region "- Delegates Types -"

        Public Delegate Sub UserAddedEventHandler(sender As Object, e As SmartSenseValueUserAddedEventArgs)
        Public Delegate Sub UserRemovedEventHandler(sender As Object, e As SmartSenseValueUserRemovedEventArgs)

#End Region

#End Region

#Region "- Fields -"

        ''' <summary>
        ''' Defines a dictionary of categories visibility.
        ''' </summary>
        <NonSerialized()>
        Private Shared _CategoryBrowsableAttributes As Dictionary(Of SmartSenseCategory, Boolean)

        ''' <summary>
        ''' Defines the value manager instance.
        ''' </summary>
        <NonSerialized()>
        Private m_ValueManager As SmartSenseValueManager

        ''' <summary>
        ''' Defines the index of this value.
        ''' </summary>
        <Braretix.Shared.Serialization.XmlElementName("IDX")>
        Private m_Index As Integer

        ''' <summary>
        ''' Defines the list of users of this value.
        ''' </summary>
        <NonSerialized()>
        Private WithEvents m_ValueUsers As SmartSenseValueUserCollection

        ''' <summary>
        ''' Defines a value that indicates whether changes are done manually or not.
        ''' </summary>
        <NonSerialized()>
        Private m_ManualChange As Boolean

        ''' <summary>
        ''' Defines a value that indicates whether this value has been initialized or not.
        ''' </summary>
        <NonSerialized()>
        Private m_Initialized As Boolean

        ''' <summary>
        ''' Defines the monitor service used to detect the scope during which this object's configuration data is being received by the xml writter.
        ''' </summary>
        <NonSerialized()>
        Private m_ConfigurationDataXmlWrittingMonitor As ConcurrentExecutionScopeMonitor

#End Region

#Region "- Properties -"

        ''' <summary>
        ''' Gets the type of this value.
        ''' </summary>
        Public MustOverride ReadOnly Property Type As SmartSenseValueType

        ''' <summary>
        ''' Gets the manager of the current value.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property ValueManager As SmartSenseValueManager Implements ISmartSenseValueManagerProvider.ValueManager
            Get
                Return Me.m_ValueManager
            End Get
        End Property

        ''' <summary>
        ''' Gets the index of this value.
        ''' </summary>
        Public ReadOnly Property Index As Integer
            Get
                Return Me.m_Index
            End Get
        End Property

        ''' <summary>
        ''' Gets the list of users of this value.
        ''' </summary>
        Public ReadOnly Property ValueUsers As SmartSenseValueUserCollection
            Get
                Return Me.m_ValueUsers
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the name of this property.
        ''' </summary>
        <Category("General")>
        <DefaultValue(DefaultValueName)>
        <Cancellable(False)>
        <XmlRepresentation(XmlRepresentation.XmlAttribute)>
        <BindableProperty(False)>
        Public Overrides ReadOnly Property Name As GenericProperty(Of String)
            Get
                Return MyBase.Name
            End Get
        End Property


        ''' <summary>
        ''' Gets or sets the category of this value.
        ''' </summary>
        <Category("General")>
        <OperationalAttribute(False, PropertyOperationState.ReadOnly)>
        <DefaultValue(0)>
        <XmlRepresentation(XmlRepresentation.XmlAttribute)>
        <ValueRepresentation(ValueRepresentation.Index)>
        <Braretix.Shared.Properties.XmlElementName("Category")>
        <CustomEnumProvider("OnQuerySmartSenseValueCategory", False, True)>
        <BindableProperty(False)>
        Public ReadOnly Property Category As GenericProperty(Of SmartSenseCategory)
            Get
                Return CType(Me.Properties("Category"), GenericProperty(Of SmartSenseCategory))
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the data source type.
        ''' </summary>
        <Category("Data Source")>
        <DisplayName("Data source type")>
        <DefaultValue(SmartSenseValueDataSourceType.Internal)>
        <XmlRepresentation(XmlRepresentation.XmlAttribute)>
        <ValueRepresentation(ValueRepresentation.Index)>
        <Braretix.Shared.Properties.XmlElementName("DataSource")>
        <CustomEnumProvider("OnQuerySmartSenseValueDataSourceType", False, True)>
        <BindableProperty(False)>
        Public ReadOnly Property DataSourceType As GenericProperty(Of SmartSenseValueDataSourceType)
            Get
                Return CType(Me.Properties("DataSourceType"), GenericProperty(Of SmartSenseValueDataSourceType))
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the data source of this value.
        ''' </summary>
        <Category("Data Source")>
        <DisplayName("Source")>
        <MergeInParent(True),
        MergableProperty(False)>
        <BindableProperty(False)>
        Public ReadOnly Property DataSource As GenericProperty(Of SmartSenseValueDataSource)
            Get
                Return CType(Me.Properties("DataSource"), GenericProperty(Of SmartSenseValueDataSource))
            End Get
        End Property


        ''' <summary>
        ''' Gets or sets the access type of this value.
        ''' </summary>
        <Category("Configuration")>
        <DisplayName("Access Type")>
        <OperationalAttribute(False, PropertyOperationState.ReadOnly)>
        <DefaultValue(3)>
        <XmlRepresentation(XmlRepresentation.XmlAttribute)>
        <ValueRepresentation(ValueRepresentation.Index)>
        <BindableProperty(False)>
        Public ReadOnly Property AccessType As GenericProperty(Of SmartSenseValueAccessType)
            Get
                Return CType(Me.Properties("AccessType"), GenericProperty(Of SmartSenseValueAccessType))
            End Get
        End Property


        ''' <summary>
        ''' Gets or sets the method this component is updated.
        ''' </summary>
        <Category("Configuration")>
        <Browsable(False)>
        <DisplayName("Update Mode")>
        <OperationalAttribute(False, PropertyOperationState.ReadOnly)>
        <DefaultValue(1)>
        <XmlRepresentation(XmlRepresentation.XmlAttribute)>
        <ValueRepresentation(ValueRepresentation.Index)>
        <BindableProperty(False)>
        Public ReadOnly Property UpdateMode As GenericProperty(Of SmartSenseValueUpdateMode)
            Get
                Return CType(Me.Properties("UpdateMode"), GenericProperty(Of SmartSenseValueUpdateMode))
            End Get
        End Property


        ''' <summary>
        ''' Gets or sets a value that indicates whether timeout feature is enabled or not.
        ''' </summary>
        <Category("Configuration")>
        <Browsable(False)>
        <DisplayName("Timeout Enabled")>
        <DefaultValue(False)>
        <XmlRepresentation(XmlRepresentation.XmlAttribute)>
        <Braretix.Shared.Properties.XmlElementName("bleTimeoutEnabled")>
        <BindableProperty(False)>
        Public ReadOnly Property TimeoutEnabled As GenericProperty(Of Boolean)
            Get
                Return CType(Me.Properties("TimeoutEnabled"), GenericProperty(Of Boolean))
            End Get
        End Property

        ''' <summary>
        ''' Gets a value that indicates whether this value can be set by user or not.
        ''' </summary>
        Public ReadOnly Property IsConfigurableByUser As Boolean
            Get
                ' Only dynamic values, with index 100 to 4096, are configurable by the user.
                Return Me.IsDynamic
            End Get
        End Property

        ''' <summary>
        ''' Gets a value that indicates whether this value is a static internal or not.
        ''' </summary>
        Public ReadOnly Property IsStaticInternal As Boolean
            Get
                ' Index ranges define the kind of value: 0 to 9 is static internal, 50 to 99 is
                ' static system, and 100 to 4096 is dynamic. An index in 10 to 49, a negative
                ' index or one above 4096 falls in no range. For example, index 42 is neither
                ' static nor dynamic, so it is neither configurable nor removable by the user.
                Return Me.Index >= SmartSenseValueManager.StaticInternalValueMinimumIndex AndAlso Me.Index <= SmartSenseValueManager.StaticInternalValueMaximumIndex
            End Get
        End Property

        ''' <summary>
        ''' Gets a value that indicates whether this value is a static system or not.
        ''' </summary>
        Public ReadOnly Property IsStaticSystem As Boolean
            Get
                ' A static system value is never visible to the user, whatever its category. Index
                ' 75, for example, always hides.
                Return Me.Index >= SmartSenseValueManager.StaticSystemValueMinimumIndex AndAlso Me.Index <= SmartSenseValueManager.StaticSystemValueMaximumIndex
            End Get
        End Property

        ''' <summary>
        ''' Gets a value that indicates whether this value is a static value or not.
        ''' </summary>
        Public ReadOnly Property IsStatic As Boolean
            Get
                Return Me.IsStaticInternal OrElse Me.IsStaticSystem
            End Get
        End Property

        ''' <summary>
        ''' Gets a value that indicates whether this value is a dynamic value or not.
        ''' </summary>
        Public ReadOnly Property IsDynamic As Boolean
            Get
                ' Both bounds are inclusive, so 100 and 4096 are dynamic and 4097 is not.
                Return Me.Index >= SmartSenseValueManager.DynamicValueMinimumIndex AndAlso Me.Index <= SmartSenseValueManager.DynamicValueMaximumIndex
            End Get
        End Property

        ''' <summary>
        ''' Gets a value that indicates whether this value can be removed by user or not.
        ''' </summary>
        Public ReadOnly Property IsRemovableByUser As Boolean
            Get
                ' Removal follows the same rule as configuration: only dynamic values can be
                ' removed by the user.
                Return Me.IsDynamic
            End Get
        End Property

        ''' <summary>
        ''' Gets a value that indicates whether this value is visible to user or not. 
        ''' </summary>
        Public ReadOnly Property IsVisibleToUser As Boolean
            Get
                ' Both conditions must hold. A static system index hides the value even when its
                ' category is visible.
                Return Not Me.IsStaticSystem AndAlso Me.IsCategoryVisibleToUser()
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets a value that indicates whether changes are done manually or not.
        ''' </summary>
        Protected Property ManualChange As Boolean
            Get
                Return Me.m_ManualChange
            End Get
            Set(value As Boolean)
                Me.m_ManualChange = value
            End Set
        End Property

        ''' <summary>
        ''' Gets the monitor service used to detect the scope during which this object's configuration data is being received by the xml writter.
        ''' </summary>
        Private ReadOnly Property ConfigurationDataXmlWrittingMonitor As ConcurrentExecutionScopeMonitor
            Get
                Return Me.m_ConfigurationDataXmlWrittingMonitor
            End Get
        End Property

        ''' <summary>
        ''' Gets the code indicating whether this instance is currently being used to compute the configuration data CRC prior to transfering to the device.
        ''' </summary>
        Public ReadOnly Property IsComputingConfigurationCrcData As Boolean Implements ISmartSenseConfigurationCrcDataProvider.IsComputingConfigurationCrcData
            Get
                ' This is True only while GetConfigurationCrcData is writing this object to XML.
                Return Me.ConfigurationDataXmlWrittingMonitor.CurrentlyWithinScope
            End Get
        End Property

#End Region

#Region "- Events -"

        ''' <summary>
        ''' Occurs when a user has been added for this value.
        ''' </summary>
        Public Event UserAdded As UserAddedEventHandler

        ''' <summary>
        ''' Occurs when a user has been removed for this value.
        ''' </summary>
        Public Event UserRemoved As UserRemovedEventHandler

#End Region

#Region "- Constructor -"

        ''' <summary>
        ''' Creates a new instance of the SmartSenseValue object
        ''' </summary>
        ''' <param name="index">The index to assign to this value. Index is not auto-generated and must be provided by the caller.</param>
        Public Sub New(index As Integer)
            Me.m_Index = index
            ' The collection is created with this value as its owner. Its Inserted and Removed
            ' events are handled through WithEvents.
            Me.m_ValueUsers = New SmartSenseValueUserCollection(Me)
            Me.m_ConfigurationDataXmlWrittingMonitor = New ConcurrentExecutionScopeMonitor()
        End Sub

        ''' <summary>
        ''' Creates a new instance of the SmartSenseValue object.
        ''' </summary>
        ''' <param name="info">The object that holds the serialized object data.</param>
        ''' <param name="context">The contextual information about the source or destination.</param>
        Public Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)

            ' The value users and the scope monitor are not serialized, so they are recreated
            ' here. After deserialization the user collection always starts empty.
            Me.m_ValueUsers = New SmartSenseValueUserCollection(Me)
            Me.m_ConfigurationDataXmlWrittingMonitor = New ConcurrentExecutionScopeMonitor()
        End Sub

#End Region

#Region "- Methods -"

#Region "- Deserialization methods -"

        ''' <summary>
        ''' Handles the end of the deserialization process.
        ''' </summary>
        ''' <param name="context">The deserialization streaming context..</param>
        Protected Overrides Sub OnDeserializationProcessCompleted(context As DeserializationStreamingContext)
            ' ManualChange suppresses OnPropertyChanged handling while the data source, the
            ' attributes and the saved state are being rebuilt from the loaded data.
            Try
                Me.ManualChange = True

                Me.AssignDataSourceValue()

                ' Update configuration attributes
                Me.UpdateConfigurationAttributes()

                ' Take pre-existing ownerships
                Me.Save()

            Finally
                ' These steps run in Finally, so the flag is reset and the base completion still
                ' runs if any step above throws.
                Me.ManualChange = False

                MyBase.OnDeserializationProcessCompleted(context)
            End Try
        End Sub

#End Region

        ''' <summary>
        ''' Changes the current device platform.
        ''' </summary>
        ''' <param name="newPlatform">The new platform to change to.</param>
        Public Overridable Sub ChangeDevicePlatform(newPlatform As Platform)
            ' newPlatform is not read. Once the value has been set up, this call does nothing,
            ' because SetupValue only runs the first time.
            Me.SetupValue()
        End Sub

#Region "- Setup methods -"

        ''' <summary>
        ''' Setups this value if needed.
        ''' </summary>
        Public Sub SetupValue()
            ' m_Initialized is set before InternalSetupValue runs, so a re-entrant call made
            ' during setup does nothing. If setup throws, it is not retried. Setup waits until a
            ' manager with a device platform is attached.
            If Not Me.m_Initialized Then
                If Me.ValueManager?.DevicePlatform IsNot Nothing Then
                    Me.m_Initialized = True

                    Me.InternalSetupValue()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Setups this value.
        ''' </summary>
        Protected Overridable Sub InternalSetupValue()
            ' Update configuration attributes
            Me.UpdateConfigurationAttributes()

            ' Take pre-existing ownerships
            Me.TakeOwnership()

            ' Setup data source
            Me.DataSource.Value.SetupDataSource()
        End Sub

        ''' <summary>
        ''' Sets the value manager to the specified value.
        ''' </summary>
        ''' <param name="manager">The value manager to set.</param>
        ''' <param name="setupValue">A value that indicates whether to setup this value or not.</param>
        ''' <remarks>This method is added for internal utilization only. It must be called from the value manager only.</remarks>
        Public Sub SetValueManager(manager As SmartSenseValueManager, setupValue As Boolean)
            Dim oldManager As SmartSenseValueManager = Me.m_ValueManager

            ' The ownership release uses the old manager while it is still assigned, before the
            ' field is replaced.
            If oldManager IsNot manager Then
                ' Release ownerships
                If oldManager IsNot Nothing AndAlso Me.OwnershipManagementEnabled Then
                    Me.ReleaseOwnership()
                End If

                Me.m_ValueManager = manager

                ' Overrides run after the field is updated, so they already see the new manager
                ' through ValueManager.
                Me.OnValueManagerChanged(oldManager, manager)
            End If

            ' This runs even when the manager is unchanged, so a repeated call with setupValue
            ' True can still perform a setup that was deferred.
            If setupValue Then Me.SetupValue()
        End Sub

        ''' <summary>
        ''' Handles the change of the value manager for this value.
        ''' </summary>
        ''' <param name="oldManager">The old value manager.</param>
        ''' <param name="newManager">The new value manager.</param>
        Protected Overridable Sub OnValueManagerChanged(oldManager As SmartSenseValueManager, newManager As SmartSenseValueManager)
        End Sub

#End Region

#Region "- Property setup methods -"

        ''' <summary>
        ''' Initializes all properties
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            ' Category
            MyBase.AddProperty(New GenericProperty(Of SmartSenseCategory)(Me, "Category"))

            ' Data source type
            MyBase.AddProperty(New GenericProperty(Of SmartSenseValueDataSourceType)(Me, "DataSourceType"))

            ' Data source
            MyBase.AddProperty(New GenericProperty(Of SmartSenseValueDataSource)(Me, "DataSource", Nothing))

            ' Access type
            MyBase.AddProperty(New GenericProperty(Of SmartSenseValueAccessType)(Me, "AccessType"))

            ' Update mode
            MyBase.AddProperty(New GenericProperty(Of SmartSenseValueUpdateMode)(Me, "UpdateMode"))

            ' Timeout enabled
            MyBase.AddProperty(New GenericProperty(Of Boolean)(Me, "TimeoutEnabled"))

            ' The DataSource property starts as Nothing, so this creates the object that matches
            ' the initial data source type before the initial state is saved.
            Me.AssignDataSourceValue()

            ' Name keeps its default behaviour when the value is cloned.
            Me.Name.KeepDefaultOnClone = True

            ' Just the properties now
            Me.Save()
        End Sub

        ''' <summary>
        ''' Validates each property of this entity.
        ''' </summary>
        Public Overrides Sub ValidateProperties()
            ' Without a manager, no validation runs at all. The configuration is compiled first,
            ' unless a compilation is already running, which avoids starting a nested compilation
            ' from inside one.
            If Me.ValueManager IsNot Nothing Then
                Dim m_CompilationManager As Compilation.SmartSenseConfigurationCompilationManager = Me.ValueManager?.CommonResource?.ConfigurationCompilationManager

                If m_CompilationManager IsNot Nothing AndAlso Not Compilation.SmartSenseConfigurationCompiler.CurrentlyWithinCompilationScope Then
                    m_CompilationManager.CompileConfigurationIfNeeded()
                End If

                MyBase.ValidateProperties()
            End If
        End Sub

#End Region

#Region "- Configuration attributes update methods -"

        ''' <summary>
        ''' Updates the companion configuration attribute of all configuration properties.
        ''' </summary>
        Protected Overridable Sub UpdateConfigurationAttributes()
            ' Category
            Me.UpdateCategoryAttributes()

            ' Data source type
            Me.UpdateDataSourceTypeAttributes()

            ' Access type
            Me.UpdateAccessTypeAttributes()

            ' Update mode
            Me.UpdateUpdateModeAttributes()
        End Sub

        ''' <summary>
        ''' Updates the attributes of category property.
        ''' </summary>
        Protected Overridable Sub UpdateCategoryAttributes()
            If Me.Category IsNot Nothing Then
                ' The old OperationalAttribute is removed first, so that exactly one remains and
                ' it reflects whether the value is currently dynamic.
                Me.Category.RemoveAttribute(Of OperationalAttribute)()

                If Me.IsConfigurableByUser Then
                    Me.Category.AddAttribute(New OperationalAttribute(True))
                Else
                    Me.Category.AddAttribute(New OperationalAttribute(False, PropertyOperationState.ReadOnly))
                End If
            End If
        End Sub

        ''' <summary>
        ''' Updates the attributes of data source type property.
        ''' </summary>
        Protected Overridable Sub UpdateDataSourceTypeAttributes()
            If Me.DataSourceType IsNot Nothing Then
                Me.DataSourceType.RemoveAttribute(Of OperationalAttribute)()

                If Me.IsConfigurableByUser Then
                    Me.DataSourceType.AddAttribute(New OperationalAttribute(True))
                Else
                    Me.DataSourceType.AddAttribute(New OperationalAttribute(False, PropertyOperationState.ReadOnly))
                End If
            End If
        End Sub

        ''' <summary>
        ''' Updates the attributes of access type property.
        ''' </summary>
        Protected Overridable Sub UpdateAccessTypeAttributes()
            ' AccessType can only be edited for Program data sources, and only on dynamic values.
            ' For every other source type it is hidden.
            If Me.DataSourceType.Value = SmartSenseValueDataSourceType.Program Then
                If Me.IsConfigurableByUser Then
                    Me.AccessType.AddAttribute(New OperationalAttribute(True))
                Else
                    Me.AccessType.AddAttribute(New OperationalAttribute(False, PropertyOperationState.ReadOnly))
                End If
            Else
                ' UpdateAccessTypeAttributes adds an attribute without removing the previous one.
                Me.AccessType.AddAttribute(New OperationalAttribute(False, PropertyOperationState.Hidden))
            End If
        End Sub

        ''' <summary>
        ''' Updates the attributes of update mode property.
        ''' </summary>
        Protected Overridable Sub UpdateUpdateModeAttributes()
            ' UpdateMode follows the same rule as AccessType: it is editable or read-only only for
            ' Program sources, and hidden otherwise.
            If Me.DataSourceType.Value = SmartSenseValueDataSourceType.Program Then
                If Me.IsConfigurableByUser Then
                    Me.UpdateMode.AddAttribute(New OperationalAttribute(True))
                Else
                    Me.UpdateMode.AddAttribute(New OperationalAttribute(False, PropertyOperationState.ReadOnly))
                End If
            Else
                Me.UpdateMode.AddAttribute(New OperationalAttribute(False, PropertyOperationState.Hidden))
            End If
        End Sub

#End Region

#Region "- Index changing methods -"

        ''' <summary>
        ''' Changes the current index of this value.
        ''' </summary>
        ''' <param name="newIndex">The new index to assign to the value.</param>
        ''' <remarks>This method is for internal use only. It should be called by the value manager to provide an index to this value.
        ''' and should not be called by the user.</remarks>
        Public Sub ChangeIndex(newIndex As Integer)
            ' Assigning the current index again does nothing, and OnIndexChanged is not called.
            If Me.m_Index <> newIndex Then
                Dim oldIndex As Integer = Me.m_Index
                Me.m_Index = newIndex

                Me.OnIndexChanged(oldIndex, newIndex)
            End If
        End Sub

        ''' <summary>
        ''' Handles the change of index of a value..
        ''' </summary>
        ''' <param name="oldIndex">The old index assigned to this instance.</param>
        ''' <param name="newIndex">The new index assigned to this instance.</param>
        Protected Overridable Sub OnIndexChanged(oldIndex As Integer, newIndex As Integer)
        End Sub

#End Region

#Region "- Resource utilities methods -"

        ''' <summary>
        ''' Gets the common resource owning this value.
        ''' </summary>
        ''' <returns>The common resource owning this value if any. Nothing otherwise.</returns>
        Public Overrides Function GetCommonResource() As SmartSenseCommonResource
            ' This returns Nothing when no manager is attached.
            Return Me.ValueManager?.CommonResource
        End Function

#End Region

#Region "- Value setup methods -"

        ''' <summary>
        ''' Sets the category value of this value using the custom enumeration provider.
        ''' </summary>
        ''' <remarks>This method should be called whenever the category value is updated programmatically.</remarks>
        Public Sub SetCategoryValue(category As SmartSenseCategory)
            ' Bypass the custom enumeration provider to prevent exceptions when category is windendows or themostat.

            ' Remove the custom enumeration provider
            Me.Category.RemoveAttribute(Of CustomEnumProviderAttribute)()
            ' Set the new value
            Me.Category.Value = category
            ' Put the custom enumeration provider
            Me.Category.AddAttribute(New CustomEnumProviderAttribute(Function() Me.OnQuerySmartSenseValueCategory(), True))
        End Sub

        ''' <summary>
        ''' Sets the data source type value of this value using the custom enumeration provider.
        ''' </summary>
        ''' <remarks>This method should be called whenever the data source type value is updated programmatically.</remarks>
        Public Sub SetDataSourceTypeValue(dataSourceType As SmartSenseValueDataSourceType)
            ' Bypass the custom enumeration provider to prevent exceptions when data source type is windows or icshift.

            ' Remove the custom enumeration provider
            Me.DataSourceType.RemoveAttribute(Of CustomEnumProviderAttribute)()
            ' Set the new value
            Me.DataSourceType.Value = dataSourceType
            ' Put the custom enumeration provider
            Me.DataSourceType.AddAttribute(New CustomEnumProviderAttribute(Function() Me.OnQuerySmartSenseValueDataSourceType(), True))
        End Sub

#End Region

#Region "- Property change handler -"

        ''' <summary>
        ''' Determines if the property changed should be handled
        ''' </summary>
        ''' <param name="e">The property changed event argument.</param>
        ''' <returns>True if the property changed is handled, False otherwise.</returns>
        Private Function ShouldHandleChange(e As PropertyValueChangedEventArgs) As Boolean
            ' Changes are ignored when they come from this class itself, when the value did not
            ' actually change, or when they happen during deserialization.
            If Me.ManualChange Then
                Return False

            ElseIf Not e.RootEvent.ValueChanged Then
                Return False

            ElseIf Me.InDeserializationProcess Then
                Return False

            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' Handles the property changed notification
        ''' </summary>
        ''' <param name="e">The property changed event argument.</param>
        Protected Overrides Sub OnPropertyChanged(e As PropertyValueChangedEventArgs)
            If Me.ShouldHandleChange(e) Then
                Try
                    Dim updateCache As Boolean = True

                    ' updateCache is always True, so each branch just tests whether the root
                    ' property is Name or DataSourceType. ManualChange is set before the handler
                    ' runs so that any property writes the handler makes are not handled again
                    ' here.
                    If updateCache = (e.RootEvent.Property Is Me.Name) Then
                        Me.ManualChange = True

                        ' Handle the name change
                        Me.HandleNamePropertyChange()
                    ElseIf updateCache = (e.RootEvent.Property Is Me.DataSourceType) Then
                        Me.ManualChange = True

                        ' Handle the change of data source type 
                        Me.HandleDataSourceTypeChange()
                    End If

                    ' Notify project has changed
                    If e.Property IsNot Nothing AndAlso Not e.Property.IsCancellable AndAlso Me.ValueManager?.Project IsNot Nothing Then Me.ValueManager.Project.NotifyProjectChanged()

                Finally
                    ' The flag is reset even when a handler throws, so later user changes are
                    ' still handled.
                    Me.ManualChange = False
                End Try
            End If

            ' The base notification runs for every change, whether or not it was handled above.
            MyBase.OnPropertyChanged(e)
        End Sub

        ''' <summary>
        ''' Handles the change of the Name property externally
        ''' </summary>
        Private Sub HandleNamePropertyChange()
            ' Writing Name raises another change notification. ManualChange is True at this point,
            ' so ShouldHandleChange rejects it and the handler does not run again.
            If String.IsNullOrEmpty(Me.Name.Value) Then Me.Name.Value = Me.GetDefaultNameToDisplay()
        End Sub

        ''' <summary>
        ''' Handles the change of the data source type property externally
        ''' </summary>
        Private Sub HandleDataSourceTypeChange()
            ' Hook to the new data source
            Me.AssignDataSourceValue()

            ' Update configuration attributes
            Me.UpdateConfigurationAttributes()
        End Sub

        ''' <summary>
        ''' Hooks the data source to this value.
        ''' </summary>
        Private Sub AssignDataSourceValue()
            Dim currentDataSource As SmartSenseValueDataSource = Me.DataSource.Value

            Select Case Me.DataSourceType.Value
                Case SmartSenseValueDataSourceType.Internal
                    ' The existing data source is kept when it already has the right type, so its
                    ' settings survive a repeated call. A new instance is created only when the
                    ' type changes.
                    If Not TypeOf Me.DataSource.Value Is SmartSenseValueDataSourceInternal Then
                        Me.DataSource.Value = New SmartSenseValueDataSourceInternal()
                    End If

                Case SmartSenseValueDataSourceType.Resource
                    If Not TypeOf Me.DataSource.Value Is SmartSenseValueDataSourceResource Then
                        Me.DataSource.Value = New SmartSenseValueDataSourceResource()
                    End If

                Case SmartSenseValueDataSourceType.Program
                    If Not TypeOf Me.DataSource.Value Is SmartSenseValueDataSourceProgram Then
                        Me.DataSource.Value = New SmartSenseValueDataSourceProgram()
                    End If

                ' Any data source type other than the three handled here leaves no data source
                ' object.
                Case Else
                    Me.DataSource.Value = Nothing

            End Select
        End Sub

        ''' <summary>
        ''' Gets the default name to display in properties panel and ui.
        ''' </summary>
        ''' <returns>The default name.</returns>
        Protected Overridable Function GetDefaultNameToDisplay() As String
            ' Without a manager the plain default name is returned, which may duplicate the name
            ' of another value.
            If Me.ValueManager Is Nothing Then
                Return DefaultValueName
            Else
                Return Me.ValueManager.GetUniqueValueName(DefaultValueName)
            End If
        End Function

#End Region

#Region "- Category visibility methods -"

        ''' <summary>
        ''' Determines if the specified value category is visible to user or not.
        ''' </summary>
        Public Function IsCategoryVisibleToUser() As Boolean
            If Me.Category IsNot Nothing Then
                Return IsCategoryVisibleToUser(Me.Category.Value)
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Determines if the specified category is visible to user or not.
        ''' </summary>
        ''' <param name="category">The category.</param>
        ''' <returns>True if category is visible to user, False otherwise.</returns>
        Public Shared Function IsCategoryVisibleToUser(category As SmartSenseCategory) As Boolean
            ' The dictionary is built once, on the first call, and is then shared by every
            ' instance. It holds one entry per public enum field. If two fields share the same
            ' underlying value, the second Add throws ArgumentException.
            If _CategoryBrowsableAttributes Is Nothing Then
                ' Constructs the categories dictionary
                _CategoryBrowsableAttributes = New Dictionary(Of SmartSenseCategory, Boolean)()
                Dim fields() As FieldInfo = GetType(SmartSenseCategory).GetFields(BindingFlags.Public Or BindingFlags.Static)

                For Each field As FieldInfo In fields
                    ' Determine if not browsable
                    Dim enumValue As SmartSenseCategory = CType(CInt(field.GetRawConstantValue()), SmartSenseCategory)
                    Dim browsable As Boolean = True

                    ' A field without a Browsable attribute counts as visible. Only an explicit
                    ' Browsable(False) hides a category.
                    If field.IsDefined(GetType(BrowsableAttribute), True) Then
                        Dim browsableAttribute As BrowsableAttribute = CType(field.GetCustomAttributes(GetType(BrowsableAttribute), True)(0), BrowsableAttribute)
                        browsable = browsableAttribute.Browsable
                    End If

                    _CategoryBrowsableAttributes.Add(enumValue, browsable)
                Next
            End If
            ' A category value that has no matching public field in SmartSenseCategory, such as an
            ' integer cast to the enum, is not a key in the dictionary and makes this lookup throw
            ' KeyNotFoundException.
            Return _CategoryBrowsableAttributes(category)
        End Function

#End Region

#Region "- Copy support methods -"

        ''' <summary>
        ''' Copies this value
        ''' </summary>
        Public Function Copy() As SmartSenseValue
            ' A manager is required here, and the copy is given the same index as the source
            ' value. Validators are off during CopyTo so that intermediate property states are not
            ' rejected. They are switched back on in Finally, even if the copy fails.
            Dim Value As SmartSenseValue = Me.ValueManager.Factory.CreateValue(Me.Type, Me.Index)

            Value.PropertyValidatorsEnabled = False
            Try
                Me.CopyTo(Value)
            Finally
                Value.PropertyValidatorsEnabled = True
            End Try

            Return Value
        End Function

#End Region

        ''' <summary>
        ''' Converts to string representation
        ''' </summary>
        Public Overrides Function ToString() As String
            Return Me.Name.Value
        End Function

#Region "- Custom enumeration methods -"

        ''' <summary>
        ''' Gets the allowed data source type list for this value.
        ''' </summary>
        Protected Function OnQuerySmartSenseValueDataSourceType() As List(Of PropertyEnumMember)
            Dim dataSourceTypes As List(Of PropertyEnumMember) = New List(Of PropertyEnumMember)()

            ' Any value that is not dynamic, including indices outside every range, is offered
            ' Internal and Program. Dynamic values are offered Resource and Program. Program is
            ' offered to both kinds.
            If Not Me.IsDynamic Then
                dataSourceTypes.Add(New PropertyEnumMember(CInt(SmartSenseValueDataSourceType.Internal), EnumTools.GetEnumMemberDescription(GetType(SmartSenseValueDataSourceType), SmartSenseValueDataSourceType.Internal)))
                dataSourceTypes.Add(New PropertyEnumMember(CInt(SmartSenseValueDataSourceType.Program), EnumTools.GetEnumMemberDescription(GetType(SmartSenseValueDataSourceType), SmartSenseValueDataSourceType.Program)))
            Else
                dataSourceTypes.Add(New PropertyEnumMember(CInt(SmartSenseValueDataSourceType.Resource), EnumTools.GetEnumMemberDescription(GetType(SmartSenseValueDataSourceType), SmartSenseValueDataSourceType.Resource)))
                dataSourceTypes.Add(New PropertyEnumMember(CInt(SmartSenseValueDataSourceType.Program), EnumTools.GetEnumMemberDescription(GetType(SmartSenseValueDataSourceType), SmartSenseValueDataSourceType.Program)))
            End If
            Return dataSourceTypes
        End Function

        ''' <summary>
        ''' Gets the allowed category list for this value.
        ''' </summary>
        Protected Function OnQuerySmartSenseValueCategory() As List(Of PropertyEnumMember)
            Dim categories As List(Of PropertyEnumMember) = New List(Of PropertyEnumMember)()
            ' With no Category property, Unspecified is used as the current value, so only the
            ' visible categories are listed.
            Dim categoryValue As SmartSenseCategory = If(Me.Category Is Nothing, SmartSenseCategory.Unspecified, Me.Category.Value)

            For Each pair As KeyValuePair(Of Long, String) In EnumTools.GetEnumMembersUsingDescription(GetType(SmartSenseCategory))
                ' The current category stays in the list even when it is hidden. Without it, a
                ' value already in a hidden category would have no matching entry in the editor
                ' list.
                If IsCategoryVisibleToUser(CType(CInt(pair.Key), SmartSenseCategory)) OrElse CInt(categoryValue) = pair.Key Then categories.Add(New PropertyEnumMember(pair.Key, pair.Value))
            Next
            Return categories
        End Function

#End Region

#Region "- Value user collection notification methods -"

        ''' <summary>
        ''' Handles the insertion of a new value user.
        ''' </summary>
        ''' <param name="sender">The sender.</param>
        ''' <param name="e">The event arguments that contains the new value user.</param>
        Private Sub m_ValueUsers_OnInserted(sender As Object, e As PowerListEventArgs(Of ISmartSenseValueUser)) Handles m_ValueUsers.Inserted
            ' The last argument is True when the inserted user is the first one, because the count
            ' is 1 after the insert.
            Me.OnValueUserAdded(New SmartSenseValueUserAddedEventArgs(Me, e.Element, Me.m_ValueUsers.Count = 1))
        End Sub

        ''' <summary>
        ''' Handles the remove of a value user.
        ''' </summary>
        ''' <param name="sender">The sender.</param>
        ''' <param name="e">The event arguments that contains the removed value user.</param>
        Private Sub m_ValueUsers_OnRemoved(sender As Object, e As PowerListEventArgs(Of ISmartSenseValueUser)) Handles m_ValueUsers.Removed
            ' The last argument is True when the removed user was the last one, because the count
            ' is 0 after the removal.
            Me.OnValueUserRemoved(New SmartSenseValueUserRemovedEventArgs(Me, e.Element, Me.m_ValueUsers.Count = 0))
        End Sub

        ''' <summary>
        ''' Occurs when a user is added for this value.
        ''' </summary>
        ''' <param name="e">The event argument that contains the added value user.</param>
        Protected Overridable Sub OnValueUserAdded(e As SmartSenseValueUserAddedEventArgs)
            ' Raise the notification event
            RaiseEvent UserAdded(Me, e)

            ' Notify the value manager.
            If Me.ValueManager IsNot Nothing Then Me.ValueManager.NotifyValueUserAdded(e)
        End Sub

        ''' <summary>
        ''' Occurs when a user is removed for this value.
        ''' </summary>
        ''' <param name="e">The event argument that contains the removed value user.</param>
        Protected Overridable Sub OnValueUserRemoved(e As SmartSenseValueUserRemovedEventArgs)
            ' Raise the notification event
            RaiseEvent UserRemoved(Me, e)

            ' Notify the value manager.
            If Me.ValueManager IsNot Nothing Then Me.ValueManager.NotifyValueUserRemoved(e)
        End Sub

#End Region

#Region "Configuration data transfert support methods"

        ''' <summary>
        ''' Gets the string representation of the configuration data of this instance.
        ''' </summary>
        ''' <returns>The string representation of the configuration data of this instance.</returns>
        Public Function GetConfigurationCrcData() As String Implements ISmartSenseConfigurationCrcDataProvider.GetConfigurationCrcData
            ' Prevent access to properties that trigger a configuration data change notification within the xml write scope
            Using scope As New ConcurrentExecutionScope(Me.ConfigurationDataXmlWrittingMonitor)
                ' While the scope is open, IsComputingConfigurationCrcData returns True. Using
                ' closes the scope even if writing the XML throws.
                Dim configurationDataXmlDocument As New XmlDocument()

                ObjectXmlHelper.WriteToXmlNode(Me, configurationDataXmlDocument)

                ' The CRC input is the entire serialized XML. Any change to a written property,
                ' attribute name or write order changes the checksum.
                Return configurationDataXmlDocument.InnerXml
            End Using
        End Function

        ''' <summary>
        ''' Compute the configuration data CRC
        ''' </summary>
        ''' <returns>The CRC</returns>
        Public Function ComputeConfigurationCrc() As UInteger
            ' The XML text is encoded as UTF-8 before hashing, so the same configuration always
            ' yields the same bytes.
            Dim configurationData() As Byte = Encoding.UTF8.GetBytes(Me.GetConfigurationCrcData())
            Dim crc As HashAlgorithm = New CRC32()

            ' CRC32 produces a 4-byte hash, which is packed into a single UInteger.
            Return BinaryConverter.ToUInt32(crc.ComputeHash(configurationData))
        End Function

#End Region

#End Region

    End Class

End Namespace
