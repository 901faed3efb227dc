' Holds the SmartVue display configuration for an IP device: backlight levels, date and time
' formats, motion application type and default scene timeout as named properties, plus a scene
' manager and a list of register bindings. The manager and bindings are live objects that are
' mirrored into the ManagerXml and BindingsXml string properties. InternalSave writes the live
' objects into that XML, with m_ManualChange set so that the property-changed handler does not
' reload what was just written. Cancel, deserialization and outside edits of the XML go the other
' way: they rebuild the manager and bindings from the XML and make the module resources that
' target this resource refresh their bindings. Validation compiles the scenes and bindings only
' when some IPSmartVueModuleResource uses this resource, and it throws on fatal errors.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Shared.Collections
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Serialization.Xml
Imports Braretix.Shared.Configuration
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Compilation

Namespace Configuration.IP
    ''' <summary>
    ''' Defines a resource that exposes configuration related to SmartVue Sensors on IP devices.
    ''' </summary>
    <Serializable()>
    <System.ComponentModel.Description("ComSensor Configuration")>
    <ResourceConfigurationInfo("SmartVueCommon"), DefaultResourceModeAttribute(CType(53, ResourceMode))>
    <global.Braretix.Shared.ObjectRead.Xml.ObjectXmlReader(GetType(IPSmartVueSceneConfigurationResourceXmlReader))>
    <global.Braretix.Shared.ObjectWrite.Xml.ObjectXmlWriter(GetType(IPSmartVueSceneConfigurationResourceXmlWriter))>
    Public Class IPSmartVueSceneConfigurationResource
        Inherits IPResource
        Implements ISmartVueSceneConfigurationResource


        ''' <summary>
        ''' Holds the manager responsible for scene management.
        ''' </summary>
        <NonSerialized()>
        Private WithEvents m_SceneManager As SmartVueSceneManager

        ''' <summary>
        ''' The manager is stored in the base-typed WithEvents field so that its RegisterRemoved
        ''' event is handled, and the getter casts it to the IP type. The setter is private and acts
        ''' only when a different instance is assigned; assigning the same instance again skips the
        ''' setup and compile.
        ''' </summary>
        Public Property SceneManager As IPSmartVueSceneManager
            Get
                Return CType(m_SceneManager, IPSmartVueSceneManager)
            End Get

            Private Set(value As IPSmartVueSceneManager)
                If Not ReferenceEquals(m_SceneManager, value) Then
                    m_SceneManager = value
                    ' SetupSceneManager returns without doing anything while Project is Nothing,
                    ' so a manager assigned before that point is set up later by
                    ' InternalSetupResource.
                    SetupSceneManager()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Each accessor looks up the property by the exact name registered in
        ''' InitializeProperties, so a name change must be made in both places.
        ''' </summary>
        <DefaultValue(SmartVueBacklightLevel.Low), DisplayName("Inactivity backlight")>
        Public Overridable ReadOnly Property InactivityBacklight As GenericProperty(Of SmartVueBacklightLevel)
            Get
                Return CType(Properties("InactivityBacklight"), GenericProperty(Of SmartVueBacklightLevel))
            End Get
        End Property

        <DefaultValue(SmartVueBacklightLevel.Low), DisplayName("Activity backlight")>
        Public Overridable ReadOnly Property ActivityBacklight As GenericProperty(Of SmartVueBacklightLevel)
            Get
                Return CType(Properties("ActivityBacklight"), GenericProperty(Of SmartVueBacklightLevel))
            End Get
        End Property

        <DefaultValue(SmartVueTimeFormat.Time12h), DisplayName("Time format")>
        Public Overridable ReadOnly Property TimeFormat As GenericProperty(Of SmartVueTimeFormat)
            Get
                Return CType(Properties("TimeFormat"), GenericProperty(Of SmartVueTimeFormat))
            End Get
        End Property

        <DefaultValue(SmartVueDateFormat.DayAndMonth), DisplayName("Date format")>
        Public Overridable ReadOnly Property DateFormat As GenericProperty(Of SmartVueDateFormat)
            Get
                Return CType(Properties("DateFormat"), GenericProperty(Of SmartVueDateFormat))
            End Get
        End Property

        <DisplayName("Motion application type")>
        Public ReadOnly Property MotionApplicationType As GenericProperty(Of Integer)
            Get
                Return CType(Properties("MotionApplicationType"), GenericProperty(Of Integer))
            End Get
        End Property

        ''' <summary>
        ''' Holds the scene manager serialized by SceneManager.SaveToXml; it is hidden from
        ''' browsing, XML output and search.
        ''' </summary>
        <Browsable(False), XmlVisible(False), SearchableProperty(False)>
        Public ReadOnly Property ManagerXml As GenericProperty(Of String)
            Get
                Return CType(Properties("ManagerXml"), GenericProperty(Of String))
            End Get
        End Property

        ''' <summary>
        ''' Holds the register bindings serialized by SaveRegisterBindingsToXml, and is hidden the
        ''' same way as ManagerXml.
        ''' </summary>
        <Browsable(False), XmlVisible(False), SearchableProperty(False)>
        Public ReadOnly Property BindingsXml As GenericProperty(Of String)
            Get
                Return CType(Properties("BindingsXml"), GenericProperty(Of String))
            End Get
        End Property

        <DefaultValue(SmartVueDateTimeFormat.DateHoursMinutes)>
        Public Overridable ReadOnly Property DateTimeFormat As GenericProperty(Of SmartVueDateTimeFormat)
            Get
                Return CType(Properties("DateTimeFormat"), GenericProperty(Of SmartVueDateTimeFormat))
            End Get
        End Property

        ''' <summary>
        ''' Has a default of 5 and is left out of the XML output.
        ''' </summary>
        <XmlVisible(False), DefaultValue(5)>
        Public ReadOnly Property DefaultSceneTimeout As GenericProperty(Of Integer)
            Get
                Return CType(Properties("DefaultSceneTimeout"), GenericProperty(Of Integer))
            End Get
        End Property

        ''' <summary>
        ''' Holds the collection of bindings for each register.
        ''' </summary>
        <NonSerialized()>
        Private m_RegisterBindings As List(Of SmartVueBindingInfo) = New List(Of SmartVueBindingInfo)()

        ''' <summary>
        ''' Is True only while InternalSave writes ManagerXml and BindingsXml, so that
        ''' OnResourcePropertyChanged does not replace the manager and bindings with fresh copies
        ''' parsed from that same XML.
        ''' </summary>
        <NonSerialized()>
        Private m_ManualChange As Boolean
        ''' <summary>
        ''' Is set by the RegisterRemoved handler when a standard register goes away. InternalSave
        ''' consumes it by cleaning module register bindings, and Cancel clears it without cleaning.
        ''' </summary>
        <NonSerialized()>
        Private m_StandardRegistersRemoved As Boolean
        ''' <summary>
        ''' Holds the collection of bindings for each register.
        ''' </summary>
        Public ReadOnly Property RegisterBindings As List(Of SmartVueBindingInfo)
            Get
                ' Returns the live list rather than a copy. Cancel, deserialization and XML
                ' property changes replace the field with a new list, so a reference a caller kept
                ' from before one of these no longer points to the list that gets saved.
                Return Me.m_RegisterBindings
            End Get
        End Property

        Public Sub New(index As Integer)
            MyBase.New(index)
        End Sub

        ''' <summary>
        ''' The NonSerialized manager and bindings are not stored; DeserializeProperty rebuilds them
        ''' from ManagerXml and BindingsXml.
        ''' </summary>
        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

#Region "implementation"

#Region "construction"

        ''' <summary>
        ''' Creates and initializes properties of the resource.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            ' The names given here are the keys that the property accessors look up.
            Properties.Add(New GenericProperty(Of SmartVueBacklightLevel)(Me, "InactivityBacklight"))
            Properties.Add(New GenericProperty(Of SmartVueBacklightLevel)(Me, "ActivityBacklight"))
            Properties.Add(New GenericProperty(Of SmartVueTimeFormat)(Me, "TimeFormat"))
            Properties.Add(New GenericProperty(Of SmartVueDateFormat)(Me, "DateFormat"))
            Properties.Add(New GenericProperty(Of Integer)(Me, "MotionApplicationType"))
            Properties.Add(New GenericProperty(Of String)(Me, "ManagerXml"))
            Properties.Add(New GenericProperty(Of String)(Me, "BindingsXml"))
            Properties.Add(New GenericProperty(Of SmartVueDateTimeFormat)(Me, "DateTimeFormat"))
            Properties.Add(New GenericProperty(Of Integer)(Me, "DefaultSceneTimeout"))

            'Prepare the default structure initial content and default scenes
            SceneManager = New IPSmartVueSceneManager()
            ' The assignment on the line above goes through the private setter and starts
            ' SetupSceneManager. The default scenes give RootScenes(0).ChildrenScenes(0), which
            ' InternalSetupResource and ResetConfiguration index directly.
            SceneManager.CreateDefaultScenes()
            ' Initialize the motion application type depending on application settings
            Dim newSection As Common.ConfigurationSection = ConfigurationTools.GetSection(Of Common.ConfigurationSection)()
            ' MotionApplicationType has no DefaultValue attribute; a new resource takes its value
            ' from the application's configuration section instead.
            MotionApplicationType.Value = newSection.SmartVueMotionApplicationType
            MotionApplicationType.Save()
        End Sub

        ''' <summary>
        ''' Applies the project measurement system before compiling, so the compile runs on that
        ''' system. The compile output is discarded here, and errors surface only through
        ''' CompileSceneManager during validation.
        ''' </summary>
        Private Sub SetupSceneManager()
            If SceneManager Is Nothing OrElse Project Is Nothing Then Return

            'Force a default measurement system.
            SceneManager.ChangeMeasurementSystem(Project.MeasurementSystem)
            'Compile everything at init.
            SceneManager.Compile(Me)

        End Sub

#End Region 'construction

#Region "Serialization"

        ''' <summary>
        ''' Serializes an <see cref="ObjectProperty"/>.
        ''' </summary>
        ''' <param name="prop">The property to serialize.</param>
        ''' <param name="info">The serialization store.</param>
        ''' <remarks>Inheritors should override this method to serialize specific properties.</remarks>
        Protected Overrides Sub SerializeProperty(prop As ObjectProperty, info As SerializationInfo)
            ' The two XML properties are wrapped in OuterableObject with a relative file path, and
            ' a Nothing value is stored as an empty string; every other property goes to the base
            ' serializer.
            If ReferenceEquals(prop, ManagerXml) Then
                'Allows external file modification
                info.AddValue(ManagerXml.Name, New OuterableObject("Config\IP\ComSensors\CommonConfig.xml", If(ManagerXml.Value, String.Empty)))
            ElseIf ReferenceEquals(prop, BindingsXml) Then
                'Allows external file modification
                info.AddValue(BindingsXml.Name, New OuterableObject("Config\IP\ComSensors\CommonBindings.xml", If(BindingsXml.Value, String.Empty)))
            Else
                MyBase.SerializeProperty(prop, info)
            End If
        End Sub

        ''' <summary>
        ''' Deserializes an <see cref="ObjectProperty"/>.
        ''' </summary>
        ''' <param name="prop">The property to deserialize.</param>
        ''' <param name="info">The serialization store.</param>
        ''' <remarks>Inheritors should override this method to load specific properties.</remarks>
        Protected Overrides Sub DeserializeProperty(prop As ObjectProperty, info As SerializationInfo)
            ' The base call loads the property value first, so the reload below reads the value
            ' just deserialized.
            MyBase.DeserializeProperty(prop, info)

            ' Bindings are loaded against the SceneManager current at that moment, so ManagerXml
            ' has to be deserialized before BindingsXml for the bindings to refer to the loaded
            ' scenes.
            If ReferenceEquals(prop, ManagerXml) Then
                'Reload scene manager.
                SceneManager = CType(IPSmartVueSceneManager.FromXml(ManagerXml.Value), IPSmartVueSceneManager)
            ElseIf ReferenceEquals(prop, BindingsXml) Then
                'Reload register bindings.
                m_RegisterBindings = SmartVueBindingInfoObjectHelper.LoadRegisterBindingsFromXml(BindingsXml.Value, SceneManager)
            End If
        End Sub

#End Region 'Serialization

#Region "Save/cancel"

        ''' <summary>
        ''' Saves the resources with integrity and transactional management.
        ''' </summary>
        Protected Overrides Sub InternalSave()
            ' Suppresses the reload in OnResourcePropertyChanged while the XML properties are
            ' rewritten; the Finally block clears the flag even if a helper throws.
            Me.m_ManualChange = True
            Try
                If SceneManager IsNot Nothing Then
                    ManagerXml.Value = SceneManager.SaveToXml()
                End If
                If RegisterBindings IsNot Nothing Then
                    ' The bindings are cleaned against the ResourceManager before serialization,
                    ' so the cleaned list is what lands in BindingsXml.
                    SmartVueBindingInfoObjectHelper.CleanRegisterBindingsInfo(RegisterBindings, ResourceManager)
                    BindingsXml.Value = SmartVueBindingInfoObjectHelper.SaveRegisterBindingsToXml(RegisterBindings)
                End If
                ' Cleans module register bindings only when a standard register was removed since
                ' the last save or cancel, and the flag is cleared only after that cleanup has
                ' run.
                If m_StandardRegistersRemoved Then
                    SmartVueBindingInfoObjectHelper.CleanAllModuleRegisterBindingsInfo(Me)
                    Me.m_StandardRegistersRemoved = False
                End If
            Finally
                Me.m_ManualChange = False
            End Try
            ' The base save runs after ManagerXml and BindingsXml hold the current state of the
            ' manager and bindings.
            MyBase.InternalSave()
        End Sub

        ''' <summary>
        ''' The base cancel runs first so that the XML properties are restored before the manager
        ''' and bindings are rebuilt from them.
        ''' </summary>
        Public Overrides Sub Cancel()
            MyBase.Cancel()

            SceneManager = CType(IPSmartVueSceneManager.FromXml(ManagerXml.Value), IPSmartVueSceneManager)

            'Reload register bindings from properties.
            Me.m_RegisterBindings = SmartVueBindingInfoObjectHelper.LoadRegisterBindingsFromXml(BindingsXml.Value, SceneManager)
            ' Every relation with this resource as target is assumed to come from an
            ' IPSmartVueModuleResource; a source of any other type makes DirectCast throw
            ' InvalidCastException.
            For Each relation In GetRelationsAsTarget()
                DirectCast(relation.FromResource, IPSmartVueModuleResource).UpdateRegisterBindings()
            Next
            ' The pending removal is dropped without cleanup because the cancel reverted the scene
            ' changes.
            Me.m_StandardRegistersRemoved = False
        End Sub

#End Region 'Save/cancel

        ''' <summary>
        ''' The base setup runs first. SetupSceneManager runs last and unconditionally, so the
        ''' manager is compiled even when the unit-icon branch is skipped.
        ''' </summary>
        Protected Overrides Sub InternalSetupResource()
            MyBase.InternalSetupResource()
            ' Indexing assumes at least one root scene with at least one child scene. Only a new
            ' resource whose first child scene is the space temperature (as the default scenes have it) gets the unit icon
            ' that matches the project measurement system, and Save persists it with its scenes.
            If IsNew AndAlso SceneManager.RootScenes(0).ChildrenScenes(0).SceneType = SmartVueSceneType.DisplaySpaceTemperature Then
                ' If the project is US, the result is DegreesFahrenheit; any other system gives
                ' DegreesCelsius. IIf evaluates both branches and returns Object, hence the CType
                ' to SmartVueUnit.
                Dim unit = CType(IIf(ResourceManager.Project.MeasurementSystem = Network.Data.MeasurementSystem.US, SmartVueUnitIcon.DegreesFahrenheit, SmartVueUnitIcon.DegreesCelsius), SmartVueUnit)
                SceneManager.RootScenes(0).ChildrenScenes(0).UnitIcon.Value = New SmartVueValueHolder(unit)
                Save()
            End If
            'ensure manager is handled
            SetupSceneManager()
        End Sub

        ''' <summary>
        ''' Reloads the scene manager when the ManagerXml property is changed.
        ''' </summary>
        ''' <param name="e">The event arguments of the event.</param>
        Protected Overrides Sub OnResourcePropertyChanged(e As ResourcePropertyChangedEventArgs)
            ' While InternalSave is writing, changes to the XML properties are ignored, so only
            ' outside edits trigger a reload.
            MyBase.OnResourcePropertyChanged(e)
            If Not Me.m_ManualChange Then
                ' A ManagerXml change rebuilds the manager, reloads the bindings against it and
                ' refreshes the modules, whereas a BindingsXml change only reloads the bindings
                ' and leaves the modules alone.
                If ReferenceEquals(e.Property, ManagerXml) Then
                    SceneManager = CType(IPSmartVueSceneManager.FromXml(ManagerXml.Value), IPSmartVueSceneManager)

                    'Reload register bindings from properties.
                    m_RegisterBindings = SmartVueBindingInfoObjectHelper.LoadRegisterBindingsFromXml(Me.BindingsXml.Value, SceneManager)
                    For Each relation In GetRelationsAsTarget()
                        DirectCast(relation.FromResource, IPSmartVueModuleResource).UpdateRegisterBindings()
                    Next
                ElseIf ReferenceEquals(e.Property, BindingsXml) Then
                    'Reload register bindings.
                    m_RegisterBindings = SmartVueBindingInfoObjectHelper.LoadRegisterBindingsFromXml(BindingsXml.Value, SceneManager)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Called when the device's measurement system has changed.
        ''' </summary>
        ''' <param name="newSystem">The new measurement system.</param>
        ''' <remarks>Inheritors should override this method to add specific actions that should be performed in that case.</remarks>
        Public Overrides Sub ChangeMeasurementSystem(newSystem As Network.Data.MeasurementSystem)
            MyBase.ChangeMeasurementSystem(newSystem)
            ' Assumes a scene manager exists; no Nothing check is made here.
            SceneManager.ChangeMeasurementSystem(newSystem)
        End Sub

#Region "Configuration"

        ''' <summary>
        ''' A non-IP platform is rejected before anything else. When no module uses this resource,
        ''' neither compilation nor base validation runs.
        ''' </summary>
        Public Overrides Sub ValidateConfiguration(platform As Platforms.Platform)
            If TypeOf platform IsNot IPPlatform Then Throw New InvalidConfigurationException("The SmartVue object used is not supported by the current device.")
            If IsUsedByAnyModule() Then
                'ensure manager is handled
                CompileSceneManager()
                ' Base validation is reached only when CompileSceneManager did not throw.
                MyBase.ValidateConfiguration(platform)
            End If
        End Sub

        ''' <summary>
        ''' Creates the generation info needed to configure the resource on the device
        ''' </summary>
        ''' <returns>The generation info.</returns>
        Protected Overrides Function CreateDeviceFileEntryForResource() As Global.Braretix.Gpl.Model.Platforms.IP.IDeviceFileEntry
            ' Returns Nothing for an unused resource, matching the skipped validation, so no
            ' device file entry is produced for it.
            If Not IsUsedByAnyModule() Then
                Return Nothing
            Else
                Return MyBase.CreateDeviceFileEntryForResource()
            End If
        End Function

        ''' <summary>
        ''' Scene and binding errors go into the same output, so the fatal error count covers both.
        ''' </summary>
        Private Function CompileSceneManager() As IPSmartVueCompilationOutput
            'Compile the scenes
            Dim output = SceneManager.Compile(Me)
            'Compile register bindings
            CompileRegisterBindings(output)

            If output.CompilationFailed Then
                ' With NumberOfFatalErrors = 1 the message reads "There are 1 error in the
                ' ComSensor…", and with 3 it reads "There are 3 errors in the ComSensor…".
                Throw New InvalidConfigurationException(String.Format("There are {0} error{1} in the ComSensor which prevent the configuration from being sent to the device.", output.NumberOfFatalErrors, IIf(output.NumberOfFatalErrors = 1, String.Empty, "s")))
            End If
            ' The cast assumes Compile returned an IPSmartVueCompilationOutput, which is the type
            ' CreateCompilationOutput builds.
            Return CType(output, IPSmartVueCompilationOutput)
        End Function

        ''' <summary>
        ''' Adds a Critical error for each binding whose object cannot be resolved, and for each one
        ''' bound to a hardware input whose signal interpretation is Disconnected or to a hardware
        ''' output whose signal type is Unassigned. Other resource types pass.
        ''' </summary>
        Public Sub CompileRegisterBindings(output As SmartVueCompilationOutput)

            ' Iterates over a snapshot, so changes made to m_RegisterBindings during the loop do
            ' not break the enumeration.
            Dim list = New List(Of SmartVueBindingInfo)(m_RegisterBindings)

            For Each binding In list

                If binding IsNot Nothing Then

                    'Check if object is still existing.
                    Dim resource = binding.GetResourceFromObjectIdentifier(ResourceManager)

                    ' A binding whose NumericObjectIdentifier is UInteger.MaxValue is excluded
                    ' from the missing-object error even when its resource name is empty.
                    If String.IsNullOrEmpty(binding.GetResourceNameFromObjectIdentifier(ResourceManager)) AndAlso
                       binding.NumericObjectIdentifier.Value <> UInteger.MaxValue Then
                        output.AddError("The BACnet object is no longer available.", ErrorSeverity.Critical, CType(binding.Register.Value, ISmartVueEntity))
                    Else
                        ' Select Case True takes the first TypeOf case that matches. A resource of
                        ' Nothing matches neither case and adds no error.
                        Select Case True
                            Case TypeOf resource Is BacnetIPHardwareInputResource
                                If CType(resource, BacnetIPHardwareInputResource).SignalInterpretation.Value = BacnetIPInputSignalInterpretation.Disconnected Then
                                    output.AddError(String.Format("The BACnet object is not valid: the {0} is not configured.", resource.GetDefaultNameToDisplay()), ErrorSeverity.Critical, CType(binding.Register.Value, ISmartVueEntity))
                                End If
                            Case TypeOf resource Is BacnetIPHardwareOutputResource
                                If CType(resource, BacnetIPHardwareOutputResource).SignalType.Value = BacnetIPOutputSignalType.Unassigned Then
                                    output.AddError(String.Format("The BACnet object is not valid: the {0} is not configured.", resource.GetDefaultNameToDisplay()), ErrorSeverity.Critical, CType(binding.Register.Value, ISmartVueEntity))
                                End If
                        End Select
                    End If
                End If
            Next

        End Sub

        ''' <summary>
        ''' Clears the bindings held here and in every related module, then reapplies the unit icon
        ''' as InternalSetupResource does, but without its scene-type check and without saving. It
        ''' relies on the defaults restored by ResetToDefault having a first root scene with a first
        ''' child scene.
        ''' </summary>
        Public Overrides Sub ResetConfiguration() Implements ISmartVueSceneConfigurationResource.ResetConfiguration
            SceneManager.ResetToDefault()
            Me.m_RegisterBindings.Clear()
            For Each relation In GetRelationsAsTarget()
                DirectCast(relation.FromResource, IPSmartVueModuleResource).RegisterBindings.Clear()
            Next
            Dim unit = CType(IIf(ResourceManager.Project.MeasurementSystem = Network.Data.MeasurementSystem.US, SmartVueUnitIcon.DegreesFahrenheit, SmartVueUnitIcon.DegreesCelsius), SmartVueUnit)
            SceneManager.RootScenes(0).ChildrenScenes(0).UnitIcon.Value = New SmartVueValueHolder(unit)
        End Sub

#End Region 'Configuration

#End Region 'implementation

#Region "ISmartVueSceneConfigurationResource"

        Private ReadOnly Property ISmartVueSceneConfigurationResource_SyncRoot As Object Implements ISmartVueSceneConfigurationResource.SyncRoot
            Get
                Return MyBase.SyncRoot
            End Get
        End Property

        Private Function GetDateTimeFormat() As SmartVueDateTimeFormat Implements ISmartVueSceneConfigurationResource.GetDateTimeFormat
            Return DateTimeFormat.Value
        End Function

        Private Function GetDateFormat() As SmartVueDateFormat Implements ISmartVueSceneConfigurationResource.GetDateFormat
            Return DateFormat.Value
        End Function

        Private Function ISmartVueSceneConfigurationResource_GetTimeFormat() As SmartVueTimeFormat Implements ISmartVueSceneConfigurationResource.GetTimeFormat
            Return TimeFormat.Value
        End Function

        ''' <summary>
        ''' Returns the IP-specific output type that CompileSceneManager casts to.
        ''' </summary>
        Public Function CreateCompilationOutput() As SmartVueCompilationOutput Implements ISmartVueSceneConfigurationResource.CreateCompilationOutput
            Return New IPSmartVueCompilationOutput()
        End Function

        ''' <summary>
        ''' Because m_SceneManager is declared WithEvents, assigning a new manager moves this
        ''' handler to that instance. Only registers in the StandardRegisters section set the flag.
        ''' </summary>
        Private Sub SceneManagerRegisterRemoved(sender As Object, e As SmartVueRegisterEventArgs) Handles m_SceneManager.RegisterRemoved
            If e.Register.Section = SmartVueRegisterSection.StandardRegisters Then
                m_StandardRegistersRemoved = True
            End If
        End Sub

        Public Function IsUsedByAnyModule() As Boolean
            ' Counts the relations where this resource is the target, filtered by
            ' IPSmartVueModuleResource; an unused resource is skipped by validation and device
            ' file creation.
            Return GetRelationsAsTarget(GetType(IPSmartVueModuleResource)).Count > 0
        End Function

        Private Function GetModuleResourceType() As Type Implements ISmartVueSceneConfigurationResource.GetModuleResourceType
            Return GetType(IPSmartVueModuleResource)
        End Function
#End Region

    End Class
End Namespace
