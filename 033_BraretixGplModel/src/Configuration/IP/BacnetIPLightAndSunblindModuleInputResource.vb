' Models one input of a BACnet/IP light-and-sunblind module as a project resource that presents
' itself as a multi-state input object. InitializeProperties registers every value under a string
' key, and the typed accessors read them back by that same key. The resource finds its parent
' module through a resource relationship in which it is the target. When inserted into a project,
' it finds or creates the matching module, looks up the corresponding input on it, and may copy
' its own configuration onto that input. The alarm object holds a back-reference to this resource,
' which is set at initialization and kept in step whenever the alarm is replaced.
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Properties
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite.Xml
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Attributes
Imports Braretix.Gpl.Model.CodeLibrary
Imports Braretix.Gpl.Model.Shapes.Blocks.IP
Imports System.Runtime.Serialization


Namespace Configuration.IP

    <[Serializable]()>
    <Description("Light Sunblind Input")>
    <IncludeInStatistics(True)>
    <DefaultResourceMode(ResourceMode.Programmed_Invisible)>
    <ResourceConfigurationInfo("BacnetLightSunblindInput")>
    <ResourceBlockInfo(GetType(BacnetIPLightSunblindModuleInput))>
    <ObjectXmlReader(GetType(BacnetIPLightAndSunblindModuleInputResourceXmlReader))>
    <ObjectXmlWriter(GetType(BacnetIPLightAndSunblindModuleInputResourceXmlWriter))>
    Public Class BacnetIPLightAndSunblindModuleInputResource
        Inherits BacnetIPObjectResource
        Implements ICustomProjectResourceInsertion, IBacnetIPAlarmProvider, ICovSubscribableObject

        ''' <summary>
        ''' Each property is registered under a string key that the accessors below cast back by
        ''' name, so a key renamed here must also be renamed in its accessor. The base properties
        ''' are initialized first, then these, then the trending properties, and Save is called
        ''' last.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            Properties.Add(New GenericProperty(Of Integer)(Me, "ModuleNumber"))
            Properties.Add(New GenericProperty(Of Integer)(Me, "InputNumber"))
            Properties.Add(New GenericProperty(Of Integer)(Me, "ModuleIdentifier"))
            Properties.Add(New GenericProperty(Of Integer)(Me, "TypeId"))
            Properties.Add(New GenericProperty(Of String)(Me, "ProgrammerName"))
            Properties.Add(New GenericProperty(Of BacnetIPNetworkValueBroadcastMode)(Me, "BroadcastMode"))
            Properties.Add(New PropertyWithUnits(Of Integer)(Me, "CovMinSendTime", UnitsManager.GetUnit(EngineeringUnits.Second)))
            Properties.Add(New PropertyWithUnits(Of Integer)(Me, "CovPeriod", UnitsManager.GetUnit(EngineeringUnits.Second)))
            ' ReportableType starts as "N/A" unless something overwrites it later.
            Properties.Add(New GenericProperty(Of String)(Me, "ReportableType", "N/A"))

            ' The default alarm is a multi-state alarm, which matches the MultiStateInput object
            ' type. It is bound to this resource right away because OnResourcePropertyChanged only
            ' rebinds alarms that are replaced later.
            Properties.Add(New GenericProperty(Of BacnetIPAlarm)(Me, "Alarm", New BacnetIPMultiStateAlarm()))
            Me.AlarmProperty.Value.SetResource(Me)

            ' Both COV times were created with the Second unit. Their units are frozen only after
            ' both properties exist, since the accessors look them up in Properties.
            CovMinSendTime.FreezeUnits = True
            CovPeriod.FreezeUnits = True

            InitializeTrendingProperties()
            Save()
        End Sub

        ''' <summary>
        ''' This accessor and the CovPeriod one below check Contains first, so the interface gets
        ''' Nothing when the property is absent. The public CovMinSendTime and CovPeriod accessors
        ''' have no such guard.
        ''' </summary>
        Private ReadOnly Property ICovSubscribableObject_CovMinSendTime() As ObjectProperty Implements ICovSubscribableObject.CovMinSendTime
            Get
                If Properties.Contains("CovMinSendTime") Then
                    Return Properties("CovMinSendTime")
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Private ReadOnly Property ICovSubscribableObject_CovPeriod() As ObjectProperty Implements ICovSubscribableObject.CovPeriod
            Get
                If Properties.Contains("CovPeriod") Then
                    Return Properties("CovPeriod")
                Else
                    Return Nothing
                End If
            End Get
        End Property

        ''' <summary>
        ''' Serialized under the element name "Address". InsertIntoProject compares it with a
        ''' module's Number to find the matching module.
        ''' </summary>
        <XmlElementName("Address")>
        <Browsable(False)>
        Public ReadOnly Property ModuleNumber() As GenericProperty(Of Integer)
            Get
                Return CType(Properties("ModuleNumber"), GenericProperty(Of Integer))
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property InputNumber() As GenericProperty(Of Integer)
            Get
                Return CType(Properties("InputNumber"), GenericProperty(Of Integer))
            End Get
        End Property

        <XmlVisible(False)>
        <Browsable(False)>
        Public ReadOnly Property TypeId() As GenericProperty(Of Integer)
            Get
                Return CType(Properties("TypeId"), GenericProperty(Of Integer))
            End Get
        End Property

        <XmlVisible(False)>
        <Browsable(False)>
        Public ReadOnly Property ProgrammerName() As GenericProperty(Of String)
            Get
                Return CType(Properties("ProgrammerName"), GenericProperty(Of String))
            End Get
        End Property

        <XmlVisible(False)>
        <Browsable(False)>
        Public ReadOnly Property ModuleIdentifier() As GenericProperty(Of Integer)
            Get
                Return CType(Properties("ModuleIdentifier"), GenericProperty(Of Integer))
            End Get
        End Property

        Public Overrides ReadOnly Property ObjectType() As Network.Data.Bacnet.ObjectType
            Get
                Return Network.Data.Bacnet.ObjectType.MultiStateInput
            End Get
        End Property

        <DisplayName("Broadcast mode")>
        <Category("BACnet Properties")>
        <ResourceDrivenUserTrigger(True)>
        <DefaultValue(0)>
        <ValueRepresentation(ValueRepresentation.Enumeration)>
        Public ReadOnly Property BroadcastMode() As GenericProperty(Of BacnetIPNetworkValueBroadcastMode)
            Get
                Return CType(Properties("BroadcastMode"), GenericProperty(Of BacnetIPNetworkValueBroadcastMode))
            End Get
        End Property

        <Category("BACnet Properties")>
        <DisplayName("COV min send time")>
        <DefaultValue(5)>
        Public Overridable ReadOnly Property CovMinSendTime() As PropertyWithUnits(Of Integer)
            Get
                Return DirectCast(Me.Properties("CovMinSendTime"), PropertyWithUnits(Of Integer))
            End Get
        End Property

        <Category("BACnet Properties")>
        <DisplayName("COV max send time")>
        <XmlElementName("CovMaxSendTime")>
        <DefaultValue(300)>
        Public Overridable ReadOnly Property CovPeriod() As PropertyWithUnits(Of Integer)
            Get
                Return DirectCast(Me.Properties("CovPeriod"), PropertyWithUnits(Of Integer))
            End Get
        End Property

        <Category("Alarm")>
        <MergeInParent(True)>
        <XmlElementName("")>
        Public ReadOnly Property AlarmProperty() As GenericProperty(Of BacnetIPAlarm) Implements IBacnetIPAlarmProvider.AlarmProperty
            Get
                Return CType(Properties("Alarm"), GenericProperty(Of BacnetIPAlarm))
            End Get
        End Property

        ''' <summary>
        ''' Returns False when the property or its value is Nothing. AndAlso short-circuits, so
        ''' Enabled is read only when an alarm object exists.
        ''' </summary>
        ReadOnly Property AlarmEnabled As Boolean Implements IBacnetIPAlarmProvider.AlarmEnabled
            Get
                Return Not Me.AlarmProperty Is Nothing _
                 AndAlso Not Me.AlarmProperty.Value Is Nothing _
                 AndAlso Me.AlarmProperty.Value.Enabled.Value
            End Get
        End Property

        ''' <summary>
        ''' Excluded from serialization, XML and the property grid. It is only exposed for
        ''' reporting, under the label "Type".
        ''' </summary>
        <SerializableProperty(False)>
        <Browsable(False)>
        <XmlVisible(False)>
        <Reportable(True, "Type")>
        Public ReadOnly Property ReportableType As GenericProperty(Of String)
            Get
                Return CType(Properties("ReportableType"), GenericProperty(Of String))
            End Get
        End Property

        ''' <summary>
        ''' The index is passed unchanged to the base resource constructor.
        ''' </summary>
        Public Sub New(index As Integer)
            MyBase.New(index)
        End Sub

        ''' <summary>
        ''' Deserialization constructor used by the serialization runtime for this Serializable
        ''' type. All state is restored by the base class.
        ''' </summary>
        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' A helper applies the module's input properties to this resource, and then the project's
        ''' measurement system is applied. The resource must already belong to a ResourceManager
        ''' with a Project, or the second line has nothing to read.
        ''' </summary>
        Public Sub ConfigureProperties(moduleInfo As ModuleInputInfo)
            BacnetIPLightAndSunblindResourceHelper.ConfigureProperties(Me, moduleInfo.ModuleInputProperties)
            ChangeMeasurementSystem(Me.ResourceManager.Project.MeasurementSystem)
        End Sub

        Public Function GetModuleResource() As BacnetIPLightAndSunblindModuleResource
            ' Takes the first relationship in which this input is the target and a module is the
            ' source. If there is none, the method returns Nothing.
            Dim rel As ResourceRelationship = GetRelationsAsTarget(GetType(BacnetIPLightAndSunblindModuleResource)).FirstOrDefault
            If Not rel Is Nothing Then
                Return CType(rel.FromResource, BacnetIPLightAndSunblindModuleResource)
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Returns String.Empty rather than Nothing when no module is linked.
        ''' </summary>
        Public Function GetModuleNameToDisplay() As String
            Dim module_ = GetModuleResource()
            If Not module_ Is Nothing Then
                Return module_.Name
            End If
            Return String.Empty
        End Function

        Public Function GetModuleNumber() As Integer
            Dim module_ = GetModuleResource()
            If Not module_ Is Nothing Then
                ' Gives a one-based number from the module's index. For example, Index 0 returns
                ' 1, so a result of 0 means no module is linked.
                Return module_.Index + 1
            End If
            Return 0
        End Function

        ''' <summary>
        ''' Locates the target module by identifier and number, creating one if none exists, then
        ''' finds the input on it by ProgrammerName. The result carries that input, which may be
        ''' Nothing, and whether this resource's configuration was copied onto it.
        ''' </summary>
        Public Function InsertIntoProject(placeHolderInsertHelper As CodeSnippetPlaceHolderInsertHelper, prj As Model.Project, preferredIndex As Integer, overrideConfiguration As Boolean) As CustomProjectResourceInsertionResult Implements ICustomProjectResourceInsertion.InsertIntoProject

            '-- Look for an existing light and sunblind module that uses the same BACNET configuration
            Dim resources = prj.ResourceManager.GetResources(GetType(BacnetIPLightAndSunblindModuleResource), True)
            Dim existingModule As BacnetIPLightAndSunblindModuleResource = Nothing
            For Each res As BacnetIPLightAndSunblindModuleResource In resources
                ' A module matches only if both values agree, and the first match wins. For
                ' example, identifier 7 with number 2 does not match a module with identifier 7
                ' and number 3.
                If res.ModuleIdentifier.Value = Me.ModuleIdentifier.Value _
                    AndAlso res.Number.Value = Me.ModuleNumber.Value Then
                    existingModule = res
                    Exit For
                End If
            Next

            '-- Look for the controlpoint
            Dim existingInput As BacnetIPLightAndSunblindModuleInputResource = Nothing
            Dim inputModule As BacnetIPLightAndSunblindModuleResource = Nothing
            If existingModule Is Nothing Then
                '-- Not found: Create a new module with given resource properties
                inputModule = CType(prj.ResourceManager.CreateNextResource(GetType(BacnetIPLightAndSunblindModuleResource), Nothing, String.Empty, True), BacnetIPLightAndSunblindModuleResource)
                prj.ResourceManager.AddResourceInfo(inputModule)
                inputModule.ModuleIdentifier.Value = Me.ModuleIdentifier.Value
                inputModule.Number.Value = Me.ModuleNumber.Value
                inputModule.Save()
                existingInput = FindInputFromModule(inputModule)
            Else
                existingInput = FindInputFromModule(existingModule)
            End If

            Dim configurationApplied As Boolean = False

            If Not existingInput Is Nothing Then
                ' Configuration is copied only when the caller asks for an override or the snippet
                ' helper created the input. Incoming bindings on the target are disposed before
                ' CopyTo overwrites its properties. Otherwise the input is returned unchanged,
                ' with configurationApplied left as False.
                If overrideConfiguration OrElse placeHolderInsertHelper.IsSnippetCreatedResource(existingInput) Then
                    ObjectPropertyBindingHelper.DisposeContainerIncommingBindings(existingInput, True)
                    CopyTo(existingInput)
                    configurationApplied = True
                End If
            End If
            Return New CustomProjectResourceInsertionResult(existingInput, configurationApplied)
        End Function

        ''' <summary>
        ''' Compares ProgrammerName case-insensitively with the invariant culture, so "Light1"
        ''' matches "LIGHT1". Returns the first match among the module's input relationships, or
        ''' Nothing if none match.
        ''' </summary>
        Private Function FindInputFromModule(ByVal lightSunblindModule As BacnetIPLightAndSunblindModuleResource) As BacnetIPLightAndSunblindModuleInputResource
            For Each relation As ResourceRelationship In lightSunblindModule.GetRelationsAsSource(GetType(BacnetIPLightAndSunblindModuleInputResource))
                If String.Equals(CType(relation.ToResource, BacnetIPLightAndSunblindModuleInputResource).ProgrammerName.Value, Me.ProgrammerName.Value, StringComparison.InvariantCultureIgnoreCase) Then
                    Return CType(relation.ToResource, BacnetIPLightAndSunblindModuleInputResource)
                End If
            Next
            Return Nothing
        End Function

        Protected Overrides Sub OnResourcePropertyChanged(e As ResourcePropertyChangedEventArgs)
            ' When the alarm value is replaced by a different object, the old alarm is detached
            ' and the new one is bound here, so only the current alarm points at this resource.
            ' Assigning an equal value skips the rebinding, and the base handler runs in every
            ' case.
            If e.RootEvent.Property Is Me.AlarmProperty AndAlso Not Object.Equals(e.RootEvent.OldValue, e.RootEvent.NewValue) Then
                If Not e.RootEvent.OldValue Is Nothing Then
                    CType(e.RootEvent.OldValue, BacnetIPAlarm).SetResource(Nothing)
                End If
                If Not e.RootEvent.NewValue Is Nothing Then
                    CType(e.RootEvent.NewValue, BacnetIPAlarm).SetResource(Me)
                End If
            End If
            MyBase.OnResourcePropertyChanged(e)
        End Sub

    End Class

End Namespace
