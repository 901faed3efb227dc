Imports System.Collections.Generic
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.Common.Resources
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.IP
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Collections
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Serialization


Namespace Configuration.IP
    ''' <summary>
    ''' IP Light output
    ''' </summary>
    <Global.System.Serializable(), Global.System.ComponentModel.Description("Light Output")> _
    <IncludeInStatistics(True)> _
    <DefaultResourceMode(ResourceMode.Advanced)> _
    <ResourceConfigurationInfo("BacnetLightOutput")> _
    <ResourceBlockInfo(GetType(Braretix.Gpl.Model.Shapes.Blocks.IP.BacnetIPLightOutput))> _
    <ObjectXmlReader(GetType(BacnetIPLightOutputResourceXmlReader))> _
    <ObjectXmlWriter(GetType(BacnetIPLightOutputResourceXmlWriter))> _
    Public Class BacnetIPLightOutputResource
        Inherits BacnetIPObjectResource
        Implements ICustomProjectResourceInsertion, IBacnetIPAlarmProvider, ICovSubscribableObject

#Region "Fields"

        ''' <summary>
        ''' Flags used for automatic change to measurement system
        ''' </summary>
        ''' <remarks>
        ''' {6F32D2F1-0504-4DA9-A1FB-CED0E4F6DF2A}
        ''' </remarks>
        <NonSerialized> _
        Private m_ManualChange As Boolean

        ''' <summary>
        ''' Light output info
        ''' </summary>
        <NonSerialized> _
        Private m_LightOutputInfo As Common.LightOutputInfo

        ''' <summary>
        ''' Property change handler
        ''' </summary>
        <NonSerialized> _
        Private m_PropertyChangeHandler As LightAndSunblindResourcePropertyChangeHandler

#End Region ' Fields




#Region "New Properties"

        ''' <summary>
        ''' Runs once per type, before first use. It maps the handler name "Dali" for this resource
        ''' type to its handler class, so CreatePropertyChangeHandler can resolve that name in
        ''' ConfigureProperties.
        ''' </summary>
        Shared Sub New()
            'Register custom property change handler
            LightAndSunblindResourcePropertyChangeManager.RegisterPropertyChangeHandlerType(GetType(BacnetIPLightOutputResource), "Dali", GetType(BacnetIPLightOutputDaliPropertyChangeHandler))
        End Sub

        ''' <summary>
        ''' Sets the values and properties which are not serialized.
        ''' </summary>
        ''' <param name="info">The serialization information.</param>
        ''' <param name="context">The streaming context.</param>
        ''' 
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.new(info, context)
        End Sub

        ''' <summary>
        ''' Initialize from a xml Element
        ''' </summary>
        Public Sub New(ByVal index As Integer)
            MyBase.New(index)
        End Sub

        ''' <summary>
        ''' Deserialization process completed
        ''' </summary>
        ''' <param name="context"></param>
        ''' <remarks></remarks>
        Protected Overrides Sub OnDeserializationProcessCompleted(ByVal context As DeserializationStreamingContext)
            'Ensure with project presence
            If ResourceManager Is Nothing Then Exit Sub

            ' Keep the caller's flag so it can be restored. Setting it to True makes
            ' ShouldHandleChange return False while properties are reset from the catalogue.
            Dim previousHandleChangeValue = Me.ManualChange
            Me.ManualChange = True

            Try
                'Reset properties
                Dim moduleInfo As LightAndSunblindModuleInfo = LightAndSunblindModuleManager.GetLightAndSunblindModule(ModuleIdentifier.Value)
                If moduleInfo IsNot Nothing Then
                    ' Catalogue outputs are matched by name, ignoring case. No match gives Nothing
                    ' and leaves properties as loaded. Two entries with the same name make
                    ' SingleOrDefault throw.
                    Dim lightOutputInfo As Common.LightOutputInfo = (From info In moduleInfo.LightOutputs Where info.Name.Equals(ProgrammerName.Value, StringComparison.InvariantCultureIgnoreCase)).SingleOrDefault
                    If lightOutputInfo IsNot Nothing Then
                        Me.ConfigureProperties(lightOutputInfo)
                    End If
                    ' Saved whenever the module is found, even without a matching output, so the
                    ' resource format is rebuilt from the deserialized type and unit.
                    Me.Save()
                End If

                ' A deserialized binary alarm is replaced by a plain BacnetIPAlarm carrying its
                ' copied settings. Only this exact stored type is converted.
                If TypeOf AlarmProperty.Value Is BacnetIPBInaryAlarm Then
                    'We turn it into a normal alarm
                    Dim newAlarm As New BacnetIPAlarm
                    CType(AlarmProperty.Value, BacnetIPBInaryAlarm).CopyTo(newAlarm)
                    Me.AlarmProperty.Value = newAlarm
                    Me.AlarmProperty.Save()
                End If

            Finally
                ' Restored in Finally, so change handling comes back even if reconfiguration or
                ' the alarm conversion throws. The base completion also runs in both cases.
                Me.ManualChange = previousHandleChangeValue
                ' Called inside Finally so base completion runs even if reconfiguration fails. The
                ' early exit above skips it when ResourceManager is Nothing.
                Call MyBase.OnDeserializationProcessCompleted(context)
            End Try
        End Sub

        ''' <summary>
        ''' Light output properties
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            ' Serialized under "Address". InsertIntoProject still compares it with the module
            ' Number.
            Me.Properties.Add(New GenericProperty(Of Integer)(Me, "ModuleNumber")) 'Keep only for backward compatibility
            Me.Properties.Add(New GenericProperty(Of Integer)(Me, "OutputNumber"))
            Me.Properties.Add(New GenericProperty(Of LightAndSunblindOutputType)(Me, "OutputType"))
            Me.Properties.Add(New GenericProperty(Of Integer)(Me, "ColorManagement"))
            Me.Properties.Add(New GenericProperty(Of Integer)(Me, "DimmingManagement"))
            Me.Properties.Add(New PropertyWithUnits(Of Single)(Me, "FadeTime"))
            Me.Properties.Add(New PropertyWithUnits(Of Single)(Me, "DefaultAction"))
            Me.Properties.Add(New GenericProperty(Of Boolean)(Me, "ReverseAction"))
            Me.Properties.Add(New GenericProperty(Of BacnetIPNetworkValueBroadcastMode)(Me, "BroadcastMode"))
            ' COV times are fixed to seconds, and their units are frozen below.
            Me.Properties.Add(New PropertyWithUnits(Of Integer)(Me, "CovMinSendTime", UnitsManager.GetUnit(EngineeringUnits.SECONDS)))
            Me.Properties.Add(New PropertyWithUnits(Of Integer)(Me, "CovPeriod", UnitsManager.GetUnit(EngineeringUnits.SECONDS)))

            Me.Properties.Add(New PropertyWithUnits(Of Single)(Me, "CovIncrement")) 'Adapted on object unit change
            Me.Properties.Add(New GenericProperty(Of EngineeringUnits)(Me, "ObjectUnit"))
            Me.Properties.Add(New GenericProperty(Of String)(Me, "ProgrammerName")) 'Light output name
            Me.Properties.Add(New GenericProperty(Of Integer)(Me, "TypeId")) 'Light output type id

            Me.Properties.Add(New GenericProperty(Of Integer)(Me, "ModuleIdentifier"))
            ' Starts as Nothing. AssignAlarmValue gives it a value of the right type once the
            ' output type is known.
            Me.Properties.Add(New GenericProperty(Of BacnetIPAlarm)(Me, "Alarm", Nothing))

            ' Computed on read from OutputType. It is not serialized (see ReportableType).
            Me.Properties.Add(New CustomGenericProperty(Of String)(Me, "ReportableType", AddressOf GetFormattedOutputType))

            'Keep min values on freeze (not adapted to measurement system or unit)
            Me.CovPeriod.FreezeUnits = True
            Me.CovMinSendTime.FreezeUnits = True
            Me.CovIncrement.FreezeUnits = True

            'Add physical values handling
            Me.InitializeTrendingProperties()

            ' Saved last, so InternalSave builds the resource format from the initial output type
            ' and unit.
            Me.Save()
        End Sub

        ''' <summary>
        ''' Configure properties
        ''' </summary>
        Public Sub ConfigureProperties(lightOutputInfo As Common.LightOutputInfo)
            ' Stored before the handler is created, because GetPropertiesInfo reads both fields.
            ' An empty handler name leaves any handler already set in place.
            m_LightOutputInfo = lightOutputInfo
            If Not String.IsNullOrEmpty(lightOutputInfo.PropertyChangeHandler) Then
                m_PropertyChangeHandler = LightAndSunblindResourcePropertyChangeManager.CreatePropertyChangeHandler(lightOutputInfo.PropertyChangeHandler, Me)
            End If

            Dim previousHandleChangeValue = Me.ManualChange
            Me.ManualChange = True

            Try
                'Retrieve the property definition from module infos
                Dim propertiesInfo As List(Of LightAndSunblindPropertyInfo) = Me.GetPropertiesInfo()
                ' Catalogue definitions are applied first. COV min send time and period are then
                ' made browsable for every output type.
                BacnetIPLightAndSunblindResourceHelper.ConfigureProperties(Me, propertiesInfo)
                'Amend visibilities
                Me.CovMinSendTime.AddAttribute(New System.ComponentModel.BrowsableAttribute(True), True)
                Me.CovPeriod.AddAttribute(New System.ComponentModel.BrowsableAttribute(True), True)
                'Cov increment (aka manual dimming) & object unit
                'Special case, see [60206]
                If (OutputType.Value = LightAndSunblindOutputType.LightDimming0_10V OrElse OutputType.Value = LightAndSunblindOutputType.LightDALI) Then
                    'So IP lighting resource is ANALOG object
                    Me.CovIncrement.AddAttribute(New System.ComponentModel.BrowsableAttribute(True), True)
                    ' Every non-OnOff type is an analog object (see ObjectType), but only Dimmable
                    ' and PowerOnOff get the increment and unit made browsable here.
                    Me.ObjectUnit.AddAttribute(New System.ComponentModel.BrowsableAttribute(True), True)
                End If
            Finally
                ' Restored before the alarm is assigned and the measurement system is changed, so
                ' those two steps run as ordinary changes rather than suppressed ones.
                Me.ManualChange = previousHandleChangeValue
            End Try

            'Alarm
            AssignAlarmValue()
            'At least attach alarm
            If Me.AlarmProperty.Value IsNot Nothing Then
                ' Links the alarm back to this resource, whether it was just created or already
                ' existed.
                Me.AlarmProperty.Value.SetResource(Me)
            End If
            ' Needs ResourceManager and its project. The deserialization path exits early when
            ' ResourceManager is Nothing, before this can be reached.
            Me.ChangeMeasurementSystem(ResourceManager.Project.MeasurementSystem)
        End Sub

        ''' <summary>
        ''' Gets the property infos
        ''' </summary>
        Public Function GetPropertiesInfo() As List(Of LightAndSunblindPropertyInfo)
            ' A new list on every call, so AdjustProperties can add or remove entries without
            ' altering the catalogue's own list. It is empty until ConfigureProperties has run.
            Dim result As New List(Of LightAndSunblindPropertyInfo)

            If m_LightOutputInfo IsNot Nothing Then
                result.AddRange(m_LightOutputInfo.LightOutputProperties)

                If m_PropertyChangeHandler IsNot Nothing Then
                    m_PropertyChangeHandler.AdjustProperties(result)
                End If
            End If

            Return result
        End Function

        ''' <summary>
        ''' Assign an adequate value to the Alarm property (if not done previously)
        ''' </summary>
        Private Sub AssignAlarmValue()
            ' Captured before any replacement so its settings can be copied into the new alarm.
            ' Nothing is copied when the current alarm already fits or when there was none.
            Dim oldValue As BacnetIPAlarm = Me.AlarmProperty.Value

            Dim outputType = Me.OutputType.Value

            'Analog or binary
            If outputType <> LightAndSunblindOutputType.Light230V Then
                'Check type
                If Not TypeOf Me.AlarmProperty.Value Is BacnetIPAnalogAlarm Then
                    Me.AlarmProperty.Value = New BacnetIPAnalogAlarm
                End If
            Else
                'Check type
                If Me.AlarmProperty.Value Is Nothing OrElse TypeOf Me.AlarmProperty.Value Is BacnetIPAnalogAlarm Then
                    ' For OnOff a missing or analog alarm is replaced by a plain alarm. Any other
                    ' existing BacnetIPAlarm is kept.
                    Me.AlarmProperty.Value = New BacnetIPAlarm
                End If
            End If

            'if oldValue had not the right corresponding alarm Type, we try to copy the settings (in priority we employ the OldValues for copy)
            If oldValue IsNot Nothing AndAlso Me.AlarmProperty.Value IsNot Nothing AndAlso Me.AlarmProperty.Value IsNot oldValue Then
                'Copy previous settings
                oldValue.CopyTo(Me.AlarmProperty.Value)
            End If

        End Sub


#End Region ' New Properties

#Region "Properties"

        ''' <summary>
        ''' Find related module resource
        ''' </summary>
        ''' <returns>Related module resource instance, or Nothing</returns>
        Public Function GetModuleResource() As BacnetIPLightAndSunblindModuleResource
            ' Only the first module relation is used. An unlinked output gives Nothing.
            Dim relationship = Me.GetRelationsAsTarget(GetType(BacnetIPLightAndSunblindModuleResource)).FirstOrDefault
            ' DirectCast throws if the related source is not a light and sunblind module.
            Return If(relationship Is Nothing, Nothing, DirectCast(relationship.FromResource, BacnetIPLightAndSunblindModuleResource))
        End Function

        ''' <summary>
        ''' Get name of container module
        ''' </summary>
        ''' <returns></returns>
        Public Function GetModuleNameToDisplay() As String
            Dim resource = GetModuleResource()
            If resource IsNot Nothing Then
                Return resource.Name
            End If
            Return String.Empty
        End Function

        ''' <summary>
        ''' Get index of container module
        ''' </summary>
        ''' <returns></returns>
        Public Function GetModuleNumber() As Integer
            Dim resource = GetModuleResource()
            If resource IsNot Nothing Then
                ' Index is zero-based and the displayed number is one-based: Index 0 gives 1. A
                ' result of 0 means no module is linked.
                Return resource.Index + 1
            End If
            Return 0
        End Function

        ''' <summary>
        ''' Insert or update the resource into a project based on custom insert logic.
        ''' </summary>
        ''' <param name="placeHolderInsertHelper"></param>
        ''' <param name="prj">Project instance, destination of insertion.</param>
        ''' <param name="preferredIndex"></param>
        ''' <param name="overrideConfiguration">Indicate whether existing resource configuration should be overriden.</param>
        ''' <returns>Update / Inserted resource (NOthing if operation was not allowed) and flag indicating whether resource was updated.</returns>
        ''' <remarks>
        ''' Custom insertion managed by this code:
        ''' - If provided project does not contain any related module resource, inject one.
        ''' - If provided project does contain a related module resource, check is it already contains a compatible child light output resource.
        ''' - If both were not met, insert new light output resource
        ''' - Always try to check is provided placeholder helper already instanciated light output.
        ''' - Pick and reuse resource to instanciate configuration over.
        ''' 
        ''' => Ensure that resources created as placeholder can still be updated, the process must only avoid double declaration / configuration.
        ''' </remarks>
        Public Function InsertIntoProject(ByVal placeHolderInsertHelper As Gpl.Model.CodeLibrary.CodeSnippetPlaceHolderInsertHelper, ByVal prj As Gpl.Model.Project, ByVal preferredIndex As Integer, ByVal overrideConfiguration As Boolean) As CustomProjectResourceInsertionResult Implements ICustomProjectResourceInsertion.InsertIntoProject
            'Try to retrieve module resource
            Dim resources = prj.ResourceManager.GetResources(GetType(BacnetIPLightAndSunblindModuleResource), True)
            Dim iPModuleResource As BacnetIPLightAndSunblindModuleResource = Nothing
            For Each prjModuleResource As BacnetIPLightAndSunblindModuleResource In resources
                ' A module matches only when both identifier and number agree. The first match
                ' wins.
                If prjModuleResource.ModuleIdentifier.Value = Me.ModuleIdentifier.Value AndAlso
                    prjModuleResource.Number.Value = Me.ModuleNumber.Value Then
                    iPModuleResource = prjModuleResource
                    Exit For
                End If
            Next

            'Try to retrieve light output
            Dim LightOutputToUpdate As BacnetIPLightOutputResource = Nothing
            Dim newIPModuleResource As BacnetIPLightAndSunblindModuleResource = Nothing
            If iPModuleResource Is Nothing Then
                'Inject new resource
                newIPModuleResource = DirectCast(prj.ResourceManager.CreateNextResource(GetType(BacnetIPLightAndSunblindModuleResource), Nothing, String.Empty, True), BacnetIPLightAndSunblindModuleResource)
                ' Registered with the resource manager before its values are set and saved.
                prj.ResourceManager.AddResourceInfo(newIPModuleResource)

                newIPModuleResource.ModuleIdentifier.Value = Me.ModuleIdentifier.Value
                newIPModuleResource.Number.Value = Me.ModuleNumber.Value
                ' Saved after both identifiers are set, so the new module is stored with its final
                ' identity.
                newIPModuleResource.Save()

                'Try to locate children
                LightOutputToUpdate = FindLightOutputFromModule(newIPModuleResource)
            Else
                'Try to locate children
                LightOutputToUpdate = FindLightOutputFromModule(iPModuleResource)
            End If

            'Copy config into found output if necessary (if resource does not exists => we're in duplication)
            Dim changeMade As Boolean = False
            ' When no output with this ProgrammerName exists under the module, the result holds
            ' Nothing and changeMade stays False. This instance is never inserted itself.
            If LightOutputToUpdate IsNot Nothing Then
                ' Outputs created by the snippet placeholder are always overwritten. Outputs that
                ' existed before are overwritten only when overrideConfiguration is set.
                If overrideConfiguration OrElse placeHolderInsertHelper.IsSnippetCreatedResource(LightOutputToUpdate) Then
                    ' Incoming bindings on the target are dropped before the configuration is
                    ' copied over it.
                    ObjectPropertyBindingHelper.DisposeContainerIncommingBindings(LightOutputToUpdate, True)
                    Me.CopyTo(LightOutputToUpdate)
                    changeMade = True
                End If
            End If

            Return New CustomProjectResourceInsertionResult(LightOutputToUpdate, changeMade)
        End Function

        ''' <summary>
        ''' Find light output from module resource
        ''' </summary>
        Private Function FindLightOutputFromModule(ByVal lightSunblindModule As BacnetIPLightAndSunblindModuleResource) As BacnetIPLightOutputResource
            For Each relation In lightSunblindModule.GetRelationsAsSource(GetType(BacnetIPLightOutputResource))
                ' Name match ignores case, matching the catalogue lookup. The first matching
                ' relation wins.
                If String.Equals(DirectCast(relation.ToResource, BacnetIPLightOutputResource).ProgrammerName.Value, Me.ProgrammerName.Value, StringComparison.InvariantCultureIgnoreCase) Then
                    Return DirectCast(relation.ToResource, BacnetIPLightOutputResource)
                End If
            Next
            Return Nothing
        End Function

#Region "Overrides"

        ''' <summary>
        ''' Configurable object types
        ''' </summary>
        Protected Overrides ReadOnly Property ConfigurableObjectTypes() As Braretix.Network.Data.Bacnet.ObjectType()
            Get
                ' Both types are listed because ObjectType switches between binary and analog with
                ' OutputType.
                Return {Braretix.Network.Data.Bacnet.ObjectType.BinaryOutput, Braretix.Network.Data.Bacnet.ObjectType.AnalogOutput}
            End Get
        End Property

        ''' <summary>
        ''' BACnet object type (binary for on/off outputs, analog otherwise)
        ''' </summary>
        Public Overrides ReadOnly Property ObjectType() As Braretix.Network.Data.Bacnet.ObjectType
            Get
                ' Only OnOff maps to a binary output. Dimmable, PowerOnOff and every other type
                ' map to analog.
                If OutputType.Value = LightAndSunblindOutputType.Light230V Then
                    Return Braretix.Network.Data.Bacnet.ObjectType.BinaryOutput
                Else
                    Return Braretix.Network.Data.Bacnet.ObjectType.AnalogOutput
                End If
            End Get
        End Property

        ''' <summary>
        ''' Initialize resource format
        ''' </summary>
        ''' <remarks></remarks>
        Protected Overrides Sub InternalSave()
            MyBase.InternalSave()
            'Object present
            If ObjectType = Network.Data.Bacnet.ObjectType.BinaryOutput Then
                ' The binary format depends only on the object type. The unit is ignored for OnOff
                ' outputs.
                Me.ResourceFormat = New BooleanFormat("ON", "OFF")
            Else
                If ObjectUnit IsNot Nothing Then
                    Me.ResourceFormat = New EngineeringUnitsFormat(ObjectUnit.Value)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Indicate mandatory property for BACnet object
        ''' </summary>
        ''' <returns></returns>
        Public Overrides Function HasPriorityTable() As Boolean
            ' Always True for this output, for every output type.
            Return True
        End Function

        ''' <summary>
        ''' Render formatted output type
        ''' </summary>
        ''' <returns></returns>
        Private Function GetFormattedOutputType() As String
            Return Braretix.Shared.Tools.EnumTools.GetEnumMemberDescription(Me.OutputType.ValueType, Me.OutputType.Value)
        End Function

#End Region 'Overrides
#End Region 'Properties

#Region "Methods"

        ''' <summary>
        ''' Send handling of property change to descendant
        ''' </summary>
        ''' <param name="e"></param>
        ''' <returns></returns>
        Public Function ShouldHandleChange(ByVal e As ResourcePropertyChangedEventArgs) As Object

            'Deserialization
            If Me.InDeserializationProcess Then Return False
            'avoid recursion over project migration
            If ManualChange Then Return False
            'whether true values changes
            If Not e.RootEvent.ValueChanged Then Return False

            ' Returned as a Boolean boxed in Object. Every path returns a Boolean.
            Return True
        End Function

        ''' <summary>
        ''' Property changed callback
        ''' </summary>
        ''' <param name="e"></param>
        Protected Overrides Sub OnResourcePropertyChanged(e As ResourcePropertyChangedEventArgs)
            'Relink the resource if the Alarm property is updated
            If e.RootEvent.Property Is Me.AlarmProperty AndAlso Not Object.Equals(e.RootEvent.OldValue, e.RootEvent.NewValue) Then
                ' The previous alarm is detached before the new one is attached, so neither keeps
                ' pointing at this resource by mistake.
                If e.RootEvent.OldValue IsNot Nothing Then
                    DirectCast(e.RootEvent.OldValue, BacnetIPAlarm).SetResource(Nothing)
                End If
                If e.RootEvent.NewValue IsNot Nothing Then
                    DirectCast(e.RootEvent.NewValue, BacnetIPAlarm).SetResource(Me)
                End If
            End If

            ' Nothing after deserialization or when the catalogue names no handler. The field is
            ' not serialized and is set only by ConfigureProperties.
            If PropertyChangeHandler IsNot Nothing Then
                PropertyChangeHandler.HandlePropertyChanged(e)
            End If

            ' Base handling runs after relinking and after the custom handler.
            MyBase.OnResourcePropertyChanged(e)
        End Sub

#End Region 'Methods

#Region "Change measurement system"

        ''' <summary>
        ''' Manual change flag
        ''' </summary>
        ''' <remarks>
        ''' {6F32D2F1-0504-4DA9-A1FB-CED0E4F6DF2A}
        ''' </remarks>
        Public Property ManualChange() As Boolean
            Get
                ' Not serialized, so it is False after deserialization until a caller sets it.
                Return Me.m_ManualChange
            End Get
            Set(ByVal value As Boolean)
                Me.m_ManualChange = value
            End Set
        End Property

#End Region 'Change measurement system

#Region "Change light output type current state"

        ''' <summary>
        ''' Module number (keep only for backward compatibility)
        ''' </summary>
        <System.ComponentModel.Browsable(False)> _
        <[Shared].Properties.XmlElementName("Address")>
        Public ReadOnly Property ModuleNumber() As GenericProperty(Of Integer)
            Get
                Return MyBase.Properties.Item("ModuleNumber")
            End Get
        End Property


        ''' <summary>
        ''' Output number
        ''' </summary>
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property OutputNumber() As GenericProperty(Of Integer)
            Get
                Return MyBase.Properties.Item("OutputNumber")
            End Get
        End Property

        ''' <summary>
        ''' Output type
        ''' </summary>
        ''' <remarks></remarks>
        <System.ComponentModel.Browsable(False)> _
        Public Overridable ReadOnly Property OutputType() As GenericProperty(Of LightAndSunblindOutputType)
            Get
                Return Properties("OutputType")
            End Get
        End Property

        ''' <summary>
        ''' Fade time
        ''' </summary>
        ''' <remarks></remarks>
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property FadeTime() As PropertyWithUnits(Of Single)
            Get
                Return MyBase.Properties.Item("FadeTime")
            End Get
        End Property

        ''' <summary>
        ''' Color management type
        ''' </summary>
        <System.ComponentModel.Browsable(False)> _
        <ResourceDrivenUserTrigger(True)>
        Public ReadOnly Property ColorManagement() As GenericProperty(Of Integer)
            Get
                Return Properties("ColorManagement")
            End Get
        End Property

        ''' <summary>
        ''' Dimming management type
        ''' </summary>
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property DimmingManagement() As GenericProperty(Of Integer)
            Get
                Return Properties("DimmingManagement")
            End Get
        End Property

        ''' <summary>
        ''' Default action on relinquish
        ''' </summary>
        ''' <remarks></remarks>
        <System.ComponentModel.Browsable(False)> _
        <[Shared].Properties.XmlElementName("RelinquishDefault")>
        Public ReadOnly Property DefaultAction() As PropertyWithUnits(Of Single)
            Get
                Return MyBase.Properties.Item("DefaultAction")
            End Get
        End Property

        ''' <summary>
        ''' Reverse action
        ''' </summary>
        ''' <remarks>ON/OPEN: 0 if action is inverted, 100 if not</remarks>
        <System.ComponentModel.Browsable(False)>
        Public ReadOnly Property ReverseAction() As GenericProperty(Of Boolean)
            Get
                Return Properties("ReverseAction")
            End Get
        End Property

        ''' <summary>
        ''' Light output type id
        ''' </summary>
        <System.ComponentModel.Browsable(False)> _
        <XmlVisible(False)>
        Public ReadOnly Property TypeId() As GenericProperty(Of Integer)
            Get
                Return MyBase.Properties.Item("TypeId")
            End Get
        End Property

        ''' <summary>
        ''' Light output name
        ''' </summary>
        <System.ComponentModel.Browsable(False)> _
        <XmlVisible(False)>
        Public ReadOnly Property ProgrammerName() As GenericProperty(Of String)
            Get
                Return MyBase.Properties.Item("ProgrammerName")
            End Get
        End Property

        ''' <summary>
        ''' Module identifier
        ''' </summary>
        <System.ComponentModel.Browsable(False)> _
        <XmlVisible(False)> _
        <System.ComponentModel.DefaultValue(-1)>
        Public ReadOnly Property ModuleIdentifier() As GenericProperty(Of Integer)
            Get
                Return MyBase.Properties.Item("ModuleIdentifier")
            End Get
        End Property


#End Region 'Change light output type current state

#Region "Object unit"

        ''' <summary>
        ''' Unit of current object
        ''' </summary>
        <System.ComponentModel.Browsable(False)> _
        <System.ComponentModel.Category("BACnet Properties")> _
        <System.ComponentModel.DisplayName("Object unit")> _
        <System.ComponentModel.DefaultValue(98)> _
        <ValueRepresentation(ValueRepresentation.Enumeration)> _
        <[Shared].Properties.XmlElementName("Units")>
        Public ReadOnly Property ObjectUnit() As GenericProperty(Of EngineeringUnits)
            Get
                Return MyBase.Properties.Item("ObjectUnit")
            End Get
        End Property

#End Region 'Object unit

#Region "COV & Broadcast"

        ''' <summary>
        ''' COV min send time (COV subscription)
        ''' </summary>
        Private ReadOnly Property ICovSubscribableObject_CovMinSendTime() As ObjectProperty Implements ICovSubscribableObject.CovMinSendTime
            Get
                ' Returns Nothing rather than failing when the property is not registered.
                If MyBase.Properties.Contains("CovMinSendTime") Then
                    Return MyBase.Properties("CovMinSendTime")
                Else
                    Return Nothing
                End If
            End Get
        End Property

        ''' <summary>
        ''' COV period (COV subscription)
        ''' </summary>
        Private ReadOnly Property ICovSubscribableObject_CovPeriod() As ObjectProperty Implements ICovSubscribableObject.CovPeriod
            Get
                If MyBase.Properties.Contains("CovPeriod") Then
                    Return MyBase.Properties("CovPeriod")
                Else
                    Return Nothing
                End If
            End Get
        End Property

        ''' <summary>
        ''' COV min send time
        ''' </summary>
        <System.ComponentModel.Browsable(False)> _
        <System.ComponentModel.Category("BACnet Properties")> _
        <System.ComponentModel.DisplayName("COV min send time")> _
        <System.ComponentModel.DefaultValue(5)> _
        Public Overridable ReadOnly Property CovMinSendTime() As Network.Data.PropertyWithUnits(Of Integer)
            Get
                Return Me.Properties.Item("CovMinSendTime")
            End Get
        End Property

        ''' <summary>
        ''' COV max send time
        ''' </summary>
        <System.ComponentModel.Browsable(False)> _
        <System.ComponentModel.Category("BACnet Properties")> _
        <System.ComponentModel.DisplayName("COV max send time")> _
        <[Shared].Properties.XmlElementName("CovMaxSendTime")> _
        <System.ComponentModel.DefaultValue(300)> _
        Public Overridable ReadOnly Property CovPeriod() As Network.Data.PropertyWithUnits(Of Integer)
            Get
                ' Written to XML as "CovMaxSendTime". The defaults are 300 here and 5 for the min
                ' send time.
                Return Me.Properties.Item("CovPeriod")
            End Get
        End Property

        ''' <summary>
        ''' COV increment
        ''' </summary>
        <System.ComponentModel.Browsable(False)> _
        <System.ComponentModel.Category("BACnet Properties")> _
        <System.ComponentModel.DisplayName("COV increment")> _
        <System.ComponentModel.DefaultValue(1)> _
        Public ReadOnly Property CovIncrement() As Network.Data.PropertyWithUnits(Of Single)
            Get
                Return MyBase.Properties.Item("CovIncrement")
            End Get
        End Property

        ''' <summary>
        ''' Broadcast Mode
        ''' </summary>
        <System.ComponentModel.Category("BACnet Properties")> _
        <System.ComponentModel.DisplayName("Broadcast mode")> _
        <System.ComponentModel.DefaultValue(0)> _
        <ValueRepresentation(ValueRepresentation.Enumeration)> _
        <ResourceDrivenUserTrigger(True)>
        Public ReadOnly Property BroadcastMode() As GenericProperty(Of BacnetIPNetworkValueBroadcastMode)
            Get
                Return MyBase.Properties.Item("BroadcastMode")
            End Get
        End Property


#End Region 'COV & Broadcast

#Region "Alarm"

        ''' <summary>
        ''' Alarm configurations
        ''' </summary>
        ''' <remarks></remarks>
        <System.ComponentModel.Category("Alarm")> _
        <MergeInParent(True)>
        <[Shared].Properties.XmlElementName("")>
        Public ReadOnly Property AlarmProperty() As GenericProperty(Of BacnetIPAlarm) Implements IBacnetIPAlarmProvider.AlarmProperty
            Get
                Return MyBase.Properties.Item("Alarm")
            End Get
        End Property

        ''' <summary>
        ''' Is alarm configured?
        ''' </summary>
        Public ReadOnly Property AlarmEnabled As Boolean Implements IBacnetIPAlarmProvider.AlarmEnabled
            Get
                ' False when the property or its value is missing, as well as when the alarm is
                ' disabled.
                Return Me.AlarmProperty IsNot Nothing AndAlso Me.AlarmProperty.Value IsNot Nothing AndAlso Me.AlarmProperty.Value.Enabled.Value
            End Get
        End Property

#End Region 'Alarm

#Region "Reportable type"

        ''' <summary>
        ''' Formatted output type for reports
        ''' </summary>
        <System.ComponentModel.Browsable(False)> _
        <SerializableProperty(False)> _
        <XmlVisible(False)> _
        <Reportable(True, "Type")>
        Public ReadOnly Property ReportableType() As CustomGenericProperty(Of String)
            Get
                Return MyBase.Properties.Item("ReportableType")
            End Get
        End Property

#End Region 'Reportable type

#Region "Light output info"

        ''' <summary>
        ''' Light output info
        ''' </summary>
        <System.ComponentModel.Browsable(False)>
        Public ReadOnly Property LightOutputInfo() As Common.LightOutputInfo
            Get
                ' Nothing until ConfigureProperties runs. It is not serialized, so it must be set
                ' again after loading.
                Return m_LightOutputInfo
            End Get
        End Property

        ''' <summary>
        ''' Property change handler
        ''' </summary>
        <System.ComponentModel.Browsable(False)>
        Public ReadOnly Property PropertyChangeHandler() As LightAndSunblindResourcePropertyChangeHandler
            Get
                Return m_PropertyChangeHandler
            End Get
        End Property

#End Region 'Light output info

    End Class
End Namespace
