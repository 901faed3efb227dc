' Models a BACnet/IP light and sunblind module as a configuration resource that owns child input,
' light-output and sunblind-output resources. When the module type changes, it looks up the module
' description, reconfigures its own properties and reconciles the owned children by TypeId:
' matching children are kept and updated, leftovers deleted, and missing ones created at indexes
' inside a per-module index block. Changing the module number is pushed to every owned child, and
' changing this resource's index moves its children into the matching block. A non-serialized flag
' stops the property-change handler from reacting to the changes it makes itself. Validation
' rejects duplicate module numbers and project-wide light or sunblind output totals above 16.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Alarms
Imports Braretix.Gpl.Model.Collections
Imports Braretix.Gpl.Model.Compilation
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Edition
Imports Braretix.Gpl.Model.Licensing
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.SmartGraphics
Imports Braretix.Shared.Collections
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Serialization

Namespace Configuration.IP

    ''' <summary>
    ''' A module bacnet resource configuration.
    ''' </summary>
    <Serializable()>
    <Description("Light Sunblind Module")>
    <DefaultResourceMode(ResourceMode.Editable Or ResourceMode.Optional Or ResourceMode.[Public] Or ResourceMode.AllowDeletion)>
    <ResourceConfigurationInfo("BacnetLightAndSunblindModule")>
    <ObjectXmlReader(GetType(IPResourceXmlReader))>
    <ObjectXmlWriter(GetType(IPResourceXmlWriter))>
    Public Class BacnetIPLightAndSunblindModuleResource
        Inherits IPResource

        ''' <summary>
        ''' Indicates if a manual change is in progress.
        ''' </summary>
        <NonSerialized()>
        Private m_ManualChange As Boolean

        ''' <summary>
        ''' Gets the module identifier.
        ''' </summary>
        <Category("General")>
        <DisplayName("Module type")>
        <XmlVisible(False)>
        <CustomEnumProvider("OnGetModuleIdentifierEnumeration")>
        <DefaultValue(-1)>
        <AutoSaveProperty()>
        Public ReadOnly Property ModuleIdentifier As GenericProperty(Of Integer)
            Get
                ' Identifier of the selected module model; the choices come from
                ' OnGetModuleIdentifierEnumeration. The value -1 is handled specially throughout:
                ' ConfigureProperties hides Number for it, validation skips such modules, and
                ' incompatible models fall back to the -1 description.
                Return DirectCast(MyBase.Properties("ModuleIdentifier"), GenericProperty(Of Integer))
            End Get
        End Property

        ''' <summary>
        ''' Gets the object name.
        ''' </summary>
        <DisplayName("Object name")>
        <Category("General")>
        <XmlVisible(False)>
        <SerializableProperty(False)>
        Public ReadOnly Property ObjectName As ReflectionMemberProperty(Of String)
            Get
                ' Wraps the reflected member "Name" and is registered in InitializeProperties just
                ' before ObjectDescription.
                Return DirectCast(MyBase.Properties("ObjectName"), ReflectionMemberProperty(Of String))
            End Get
        End Property

        ''' <summary>
        ''' Gets the module number.
        ''' </summary>
        <Browsable(False)>
        <XmlVisible(False)>
        Public ReadOnly Property Number As GenericProperty(Of Integer)
            Get
                ' Acts as the module address: ValidateMacAddressUsage compares it between modules
                ' and it is copied into ModuleNumber of every owned child.
                Return DirectCast(MyBase.Properties("Number"), GenericProperty(Of Integer))
            End Get
        End Property

        ''' <summary>
        ''' Creates a new instance of the <see cref="BacnetIPLightAndSunblindModuleResource"/> class.
        ''' </summary>
        Public Sub New(index As Integer)
            MyBase.New(index)

        End Sub

        ''' <summary>
        ''' Creates a new instance of the <see cref="BacnetIPLightAndSunblindModuleResource"/> class.
        ''' </summary>
        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo,
                          context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' This operation is called when the object deserialization process is completed.
        ''' If this method is override, ensure that the base is called first.
        ''' </summary>
        Protected Overrides Sub OnDeserializationProcessCompleted(context As DeserializationStreamingContext)
            ' Reapplies model-specific property configuration after loading. m_ManualChange is
            ' raised so the property changes made here are not handled as user edits in
            ' OnResourcePropertyChanged; the Finally clears it and calls the base on every exit
            ' path, including the early returns.
            Try
                ' ConfigureProperties reads the project's measurement system through
                ' ResourceManager, so nothing can be reconfigured while the resource is detached.
                If ResourceManager Is Nothing Then Return
                m_ManualChange = True
                Dim moduleInfo = LightAndSunblindModuleManager.GetLightAndSunblindModule(ModuleIdentifier.Value)
                ' An identifier with no known model leaves the deserialized properties untouched.
                If moduleInfo Is Nothing Then Return
                ConfigureProperties(moduleInfo)
                Save()
            Finally
                m_ManualChange = False
                MyBase.OnDeserializationProcessCompleted(context)
            End Try
        End Sub

        ''' <summary>
        ''' InitializeProperties.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            ' The base call runs first so ObjectDescription already exists when its position is
            ' looked up below.
            MyBase.InitializeProperties()

            ' Inserting at the index of ObjectDescription places ObjectName directly in front of
            ' it in the property list.
            Properties.Insert(Properties.IndexOf(Me.ObjectDescription),
                              New ReflectionMemberProperty(Of String)(Me, "ObjectName", "Name"))
            'object name in bacnet/ip an equivalent of the Object Description in bacnet/ms
            Properties.Add(New GenericProperty(Of Integer)(Me, "ModuleIdentifier"))
            ' The names passed here must match the keys used by the ModuleIdentifier and Number
            ' getters, which cast the looked-up entry to GenericProperty(Of Integer).
            Properties.Add(New GenericProperty(Of Integer)(Me, "Number"))

            ' Resetting ObjectName gives an empty string.
            ObjectName.PropertyResetValue = String.Empty

            Me.Save()
        End Sub

        ''' <summary>
        ''' Called when a property requires enumeration values or items.
        ''' </summary>
        Protected Function OnGetModuleIdentifierEnumeration() As List(Of PropertyEnumMember)
            ' Lists only the models supported on this resource's device platform, each as an
            ' identifier/name pair; if none are supported the list is empty.
            Dim sensors = New List(Of PropertyEnumMember)
            For Each supportedModule In LightAndSunblindModuleManager.GetSupportedLightAndSunblindModules(Me.DevicePlatform)
                sensors.Add(New PropertyEnumMember(supportedModule.Identifier, supportedModule.Name))
            Next
            Return sensors
        End Function

        ''' <summary>
        ''' Occurs when a resource property change has been detected.
        ''' </summary>
        ''' <param name="e">The event data.</param>
        Protected Overrides Sub OnResourcePropertyChanged(e As ResourcePropertyChangedEventArgs)
            MyBase.OnResourcePropertyChanged(e)

            ' Reacts only to real user edits: not during deserialization, only when attached to a
            ' manager, not while this handler is already cascading changes, and only when old and
            ' new values differ (Object.Equals also handles Nothing).
            If Not InDeserializationProcess AndAlso Me.ResourceManager IsNot Nothing AndAlso Not m_ManualChange AndAlso Not Object.Equals(e.RootEvent.OldValue, e.RootEvent.NewValue) Then
                Try
                    ' The flag covers the whole cascade, so property changes raised by
                    ' AssignResources or UpdateResourcesMacAddress do not re-enter here; the
                    ' Finally clears it even when child creation throws
                    ' NoMoreResourceAvailableException.
                    m_ManualChange = True
                    ' Each case is a reference comparison against this resource's own property
                    ' objects; changes to any other property fall through without action.
                    Select Case True
                        Case e.Property Is ModuleIdentifier
                            AssignResources()

                        Case e.Property Is Number
                            UpdateResourcesMacAddress()
                    End Select
                Finally
                    m_ManualChange = False
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Handles index changes
        ''' </summary>
        ''' <param name="oldIndex">Old index</param>
        ''' <param name="newIndex">New index</param>
        Protected Overrides Sub OnIndexChanged(oldIndex As Integer, newIndex As Integer)
            MyBase.OnIndexChanged(oldIndex, newIndex)
            ' Children are relocated only when the index really changed.
            If oldIndex <> newIndex Then
                ' Updates resources indexes
                UpdateResourceIndexes(newIndex)
            End If
        End Sub

        ''' <summary>
        ''' Updates the indexes of associated resources
        ''' </summary>
        ''' <param name="newIndex">New index</param>
        Private Sub UpdateResourceIndexes(newIndex As Integer)
            ' Each module index n owns the index block starting at 8000 + (n + 1) * 100; for
            ' example, index 2 gives 8300.
            Dim baseIndex = 8000 + ((newIndex + 1) * 100)

            For Each relation In GetRelationsAsSource()
                ' Keeps each child's position within the block: moving from index 1 to 3 turns
                ' child 8215 (8215 Mod 100 = 15) into 8400 + 15 = 8415. Every owned child is
                ' moved, whatever its type.
                ResourceManager.ChangeResourceIndex(relation.ToResource, baseIndex + (relation.ToResource.Index Mod 100))
            Next
        End Sub


        ''' <summary>
        ''' This operation will ensure that all the module properties are updated with the current module.
        ''' </summary>
        Private Sub ConfigureProperties(moduleInfo As LightAndSunblindModuleInfo)
            ' For the -1 model, Number is hidden from the property grid and no model-specific
            ' properties are applied.
            If moduleInfo.Identifier = -1 Then
                Me.Number.AddAttribute(New BrowsableAttribute(False))

                Exit Sub
            End If

            ' Model-specific properties are applied first, then adjusted to the project's
            ' measurement system, which requires ResourceManager to be set.
            BacnetIPLightAndSunblindResourceHelper.ConfigureProperties(Me, moduleInfo.LightAndSunblindModuleProperties)
            ChangeMeasurementSystem(Me.ResourceManager.Project.MeasurementSystem)
        End Sub

        ''' <summary>
        ''' This operation will ensure that all the sensors and dimmers in relation
        ''' with this resource match against the modup type of this module.
        ''' </summary>
        Private Sub AssignResources()
            ' If the identifier matches no model, nothing changes and the existing children are
            ' kept as they are.
            Dim moduleInfo = LightAndSunblindModuleManager.GetLightAndSunblindModule(ModuleIdentifier.Value)

            If moduleInfo IsNot Nothing Then
                ' A model not compatible with this platform is replaced by the -1 description,
                ' whose input and output lists then drive the reconciliation. The steps run in
                ' order, so an exception in a later step leaves the earlier steps applied.
                If Not moduleInfo.IsPlatformCompatible(Me.DevicePlatform) Then moduleInfo = LightAndSunblindModuleManager.GetLightAndSunblindModule(-1)
                ConfigureProperties(moduleInfo)
                AssignModuleInputResources(moduleInfo)
                AssignLightResources(moduleInfo)
                AssignSunblindResources(moduleInfo)
            End If
        End Sub

        ''' <summary>
        ''' Assigns module input ressource
        ''' </summary>
        ''' <param name="moduleInfo">Module info</param>
        Private Sub AssignModuleInputResources(moduleInfo As LightAndSunblindModuleInfo)
            ' Get current inputs
            Dim existingInputResources As List(Of BacnetIPLightAndSunblindModuleInputResource) = New List(Of BacnetIPLightAndSunblindModuleInputResource)()

            ' Collects the input children currently owned through source relations.
            For Each relation In GetRelationsAsSource(GetType(BacnetIPLightAndSunblindModuleInputResource))
                existingInputResources.Add(CType(relation.ToResource, BacnetIPLightAndSunblindModuleInputResource))
            Next

            ' Find missing inputs
            Dim missings As List(Of ModuleInputInfo) = New List(Of ModuleInputInfo)()

            For Each input As ModuleInputInfo In moduleInfo.ModuleInputs
                ' Matches by TypeId only. Because matched children are removed from the list, two
                ' model inputs with the same TypeId each claim a different existing child.
                Dim foundInput = existingInputResources.Find(Function(i) i.TypeId.Value = input.TypeId)
                If foundInput IsNot Nothing Then
                    ' Update number and delete from existing
                    foundInput.ModuleNumber.Value = Me.Number.Value
                    foundInput.ModuleIdentifier.Value = moduleInfo.Identifier
                    ' Removal marks the child as kept; whatever remains in the list after this
                    ' loop no longer fits the model.
                    existingInputResources.Remove(foundInput)
                Else
                    missings.Add(input)
                End If
            Next

            ' Delete un-use inputs
            For Each resource As ResourceUsageInfo In existingInputResources
                ' Deletes children whose TypeId the new model no longer has.
                resource.Delete()
            Next

            ' Create missing inputs
            Dim index As Integer = 0

            For Each input As ModuleInputInfo In missings
                ' The limit of 16 is counted over the resource manager's input resources, not just
                ' this module's, and is checked before each creation, so children created earlier
                ' in the loop remain if it throws midway.
                If ResourceManager.GetResources(GetType(BacnetIPLightAndSunblindModuleInputResource), True).Count >= 16 Then
                    Dim message As String = String.Format(My.Resources.Model_Strings.ResourceUsageCollection_GetFirstResourceIndex_NoMoreResource, ResourceManager.GetResourceDisplayName(GetType(BacnetIPLightAndSunblindModuleInputResource)), 16)
                    Throw New NoMoreResourceAvailableException(GetType(BacnetIPLightAndSunblindModuleInputResource), message)
                End If
                ' Only new children advance index, so new inputs of a module at index 0 go to
                ' 8110, 8111 and onward.
                Dim resourceIndex = (GetLightAndSunblindInputOffset() + index)
                ' The child is created inactive, filled from the model's input description and
                ' saved before the ownership relation is added.
                Dim sensor = CType(ResourceManager.CreateInactiveResource(GetType(BacnetIPLightAndSunblindModuleInputResource), resourceIndex), BacnetIPLightAndSunblindModuleInputResource)
                ' Setup resource
                sensor.TypeId.Value = input.TypeId
                sensor.ModuleNumber.Value = Me.Number.Value
                sensor.ModuleIdentifier.Value = moduleInfo.Identifier
                sensor.ProgrammerName.Value = input.Name
                sensor.ConfigureProperties(input)
                sensor.Save()
                ' The relation is what later lets GetRelationsAsSource find this child for
                ' reconciliation, index moves and number updates.
                ResourceManager.AddRelation(Me, sensor, ResourceRelationshipType.SingleOwnership)
                index += 1
            Next
        End Sub

        ''' <summary>
        ''' Inputs start 10 into this module's index block; for index 0 that is 8100 + 10 = 8110.
        ''' </summary>
        Public Function GetLightAndSunblindInputOffset() As Integer
            Dim baseIndex = 8000 + ((Me.Index + 1) * 100)

            ' Return index offset
            Return (baseIndex + 10)
        End Function

        ''' <summary>
        ''' Light outputs start 20 into the block; for index 0 that is 8120.
        ''' </summary>
        Public Function GetLightOutputOffset() As Integer
            Dim baseIndex = 8000 + ((Me.Index + 1) * 100)

            ' Return index offset
            Return (baseIndex + 20)
        End Function

        ''' <summary>
        ''' Sunblind outputs start 30 into the block; for index 0 that is 8130.
        ''' </summary>
        Public Function GetSunblindOutputOffset() As Integer
            Dim baseIndex = 8000 + ((Me.Index + 1) * 100)

            ' Return index offset
            Return (baseIndex + 30)
        End Function

        ''' <summary>
        ''' Assigns light resource
        ''' </summary>
        ''' <param name="moduleInfo">ModuleInfo</param>
        Private Sub AssignLightResources(moduleInfo As LightAndSunblindModuleInfo)
            ' Get current outputs
            Dim existingLightOutputResources As List(Of BacnetIPLightOutputResource) = New List(Of BacnetIPLightOutputResource)()

            ' Same reconciliation as for inputs, applied to owned light-output children.
            For Each relation In GetRelationsAsSource(GetType(BacnetIPLightOutputResource))
                existingLightOutputResources.Add(CType(relation.ToResource, BacnetIPLightOutputResource))
            Next

            ' Find missing outputs
            Dim missings As List(Of LightOutputInfo) = New List(Of LightOutputInfo)()

            For Each input As LightOutputInfo In moduleInfo.LightOutputs
                ' First unclaimed child with the same TypeId is reused, and its module number and
                ' identifier are refreshed.
                Dim foundInput = existingLightOutputResources.Find(Function(i) i.TypeId.Value = input.TypeId)
                If foundInput IsNot Nothing Then
                    ' Update number and delete from existing
                    foundInput.ModuleNumber.Value = Me.Number.Value
                    foundInput.ModuleIdentifier.Value = moduleInfo.Identifier
                    existingLightOutputResources.Remove(foundInput)
                Else
                    missings.Add(input)
                End If
            Next

            ' Delete un-use outputs
            For Each resource As ResourceUsageInfo In existingLightOutputResources
                ' Removes light outputs the current model no longer defines.
                resource.Delete()
            Next

            ' Create missing outputs
            Dim index As Integer = 0

            For Each input As LightOutputInfo In missings
                ' The limit of 16 light outputs is checked over the resource manager's light
                ' outputs before each creation.
                If ResourceManager.GetResources(GetType(BacnetIPLightOutputResource), True).Count >= 16 Then
                    Dim message As String = String.Format(My.Resources.Model_Strings.ResourceUsageCollection_GetFirstResourceIndex_NoMoreResource, ResourceManager.GetResourceDisplayName(GetType(BacnetIPLightOutputResource)), 16)
                    Throw New NoMoreResourceAvailableException(GetType(BacnetIPLightOutputResource), message)
                End If
                ' New light outputs are numbered consecutively from the light band, e.g. 8120 and
                ' 8121 for index 0.
                Dim resourceIndex = (GetLightOutputOffset() + index)
                Dim output = CType(ResourceManager.CreateInactiveResource(GetType(BacnetIPLightOutputResource), resourceIndex), BacnetIPLightOutputResource)
                ' Setup resource
                output.TypeId.Value = input.TypeId
                output.ModuleNumber.Value = Me.Number.Value
                output.ModuleIdentifier.Value = moduleInfo.Identifier
                output.ProgrammerName.Value = input.Name
                output.ConfigureProperties(input)
                output.Save()
                ResourceManager.AddRelation(Me, output, ResourceRelationshipType.SingleOwnership)
                index += 1
            Next
        End Sub

        ''' <summary>
        ''' Assigns sunblind resource
        ''' </summary>
        ''' <param name="moduleInfo">ModuleInfo</param>
        Private Sub AssignSunblindResources(moduleInfo As LightAndSunblindModuleInfo)
            ' Get current outputs
            Dim existingSunblindOutputResources As List(Of BacnetIPSunblindOutputResource) = New List(Of BacnetIPSunblindOutputResource)()

            ' Same reconciliation as for inputs, applied to owned sunblind-output children.
            For Each relation In GetRelationsAsSource(GetType(BacnetIPSunblindOutputResource))
                existingSunblindOutputResources.Add(CType(relation.ToResource, BacnetIPSunblindOutputResource))
            Next

            ' Find missing outputs
            Dim missings As PowerList(Of SunblindOutputInfo) = New PowerList(Of SunblindOutputInfo)()

            For Each input As SunblindOutputInfo In moduleInfo.SunblindOutputs
                ' First unclaimed child with the same TypeId is reused, and its module number and
                ' identifier are refreshed.
                Dim foundInput = existingSunblindOutputResources.Find(Function(i) i.TypeId.Value = input.TypeId)
                If foundInput IsNot Nothing Then
                    ' Update number and delete from existing
                    foundInput.ModuleNumber.Value = Me.Number.Value
                    foundInput.ModuleIdentifier.Value = moduleInfo.Identifier
                    existingSunblindOutputResources.Remove(foundInput)
                Else
                    missings.Add(input)
                End If
            Next

            ' Delete un-use outputs
            For Each resource As ResourceUsageInfo In existingSunblindOutputResources
                ' Removes sunblind outputs the current model no longer defines.
                resource.Delete()
            Next

            ' Create missing outputs
            Dim index As Integer = 0

            For Each input As SunblindOutputInfo In missings
                ' The limit of 16 sunblind outputs is checked over the resource manager's sunblind
                ' outputs before each creation.
                If ResourceManager.GetResources(GetType(BacnetIPSunblindOutputResource), True).Count >= 16 Then
                    Dim message As String = String.Format(My.Resources.Model_Strings.ResourceUsageCollection_GetFirstResourceIndex_NoMoreResource, ResourceManager.GetResourceDisplayName(GetType(BacnetIPSunblindOutputResource)), 16)
                    Throw New NoMoreResourceAvailableException(GetType(BacnetIPSunblindOutputResource), message)
                End If
                ' New sunblind outputs are numbered consecutively from the sunblind band, e.g.
                ' 8130 and 8131 for index 0.
                Dim resourceIndex = (GetSunblindOutputOffset() + index)
                Dim output = CType(ResourceManager.CreateInactiveResource(GetType(BacnetIPSunblindOutputResource), resourceIndex), BacnetIPSunblindOutputResource)
                ' Setup resource
                output.TypeId.Value = input.TypeId
                output.ModuleNumber.Value = Me.Number.Value
                output.ModuleIdentifier.Value = moduleInfo.Identifier
                output.ProgrammerName.Value = input.Name
                output.ConfigureProperties(input)
                output.Save()
                ResourceManager.AddRelation(Me, output, ResourceRelationshipType.SingleOwnership)
                index += 1
            Next
        End Sub

        ''' <summary>
        ''' Assign the module mac address to the resources that use en address like input and output modules.
        ''' </summary>
        Private Sub UpdateResourcesMacAddress()
            ' Copies only Number into ModuleNumber of all three child kinds; their
            ' ModuleIdentifier is left unchanged.
            For Each relation In GetRelationsAsSource(GetType(BacnetIPLightAndSunblindModuleInputResource))
                Dim resource = CType(relation.ToResource, BacnetIPLightAndSunblindModuleInputResource)
                resource.ModuleNumber.Value = Me.Number.Value
            Next
            For Each relation In GetRelationsAsSource(GetType(BacnetIPLightOutputResource))
                Dim resource = CType(relation.ToResource, BacnetIPLightOutputResource)
                resource.ModuleNumber.Value = Me.Number.Value
            Next
            For Each relation In GetRelationsAsSource(GetType(BacnetIPSunblindOutputResource))
                Dim resource = CType(relation.ToResource, BacnetIPSunblindOutputResource)
                resource.ModuleNumber.Value = Me.Number.Value
            Next
        End Sub

        ''' <summary>
        ''' Validate the resource configuration.
        ''' </summary>
        Public Overrides Sub ValidateConfiguration(platform As Platforms.Platform)
            ' Base validation runs first; each of the two checks below throws
            ' InvalidConfigurationException on failure.
            MyBase.ValidateConfiguration(platform)

            ValidateMacAddressUsage()
            ValidateOutputResourceUsageLimitation()
        End Sub

        Public Sub ValidateMacAddressUsage()
            ' Modules of the -1 model are excluded both as the checked module and as the ones
            ' compared against.
            If Me.ModuleIdentifier.Value <> -1 Then
                Dim modules As List(Of BacnetIPLightAndSunblindModuleResource) = Me.ResourceManager.GetResources(Of BacnetIPLightAndSunblindModuleResource)(True)

                For Each moduleConf In modules
                    ' The current module is skipped by reference so it is not compared with
                    ' itself.
                    If moduleConf Is Me OrElse moduleConf.ModuleIdentifier.Value = -1 Then Continue For
                    If moduleConf.Number.Value = Me.Number.Value Then
                        Throw New InvalidConfigurationException("More than one light and sunblind module shares the same address.")
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Validates output resources usage limitation.
        ''' </summary>
        Public Sub ValidateOutputResourceUsageLimitation()
            Dim totalLightOutputs As Integer = 0
            Dim totalSunblindOutputs As Integer = 0
            Dim currentModuleInfo As LightAndSunblindModuleInfo = Nothing

            ' Sums outputs over every module in the resource manager, this one included, resolving
            ' each model the same way AssignResources does but always against this resource's
            ' device platform.
            For Each resource In Me.ResourceManager.GetResources(Of BacnetIPLightAndSunblindModuleResource)(True)
                Dim moduleInfo As LightAndSunblindModuleInfo = LightAndSunblindModuleManager.GetLightAndSunblindModule(resource.ModuleIdentifier.Value)
                ' An unknown identifier builds no children; an incompatible model builds them from the -1 entry.
                If moduleInfo Is Nothing Then Continue For
                If Not moduleInfo.IsPlatformCompatible(Me.DevicePlatform) Then moduleInfo = LightAndSunblindModuleManager.GetLightAndSunblindModule(-1)
                totalLightOutputs += moduleInfo.LightOutputs.Count
                totalSunblindOutputs += moduleInfo.SunblindOutputs.Count

                If resource Is Me Then
                    currentModuleInfo = moduleInfo
                End If
            Next
            ' If this module's own model is unknown, no limit is enforced for it.
            If currentModuleInfo Is Nothing Then Return

            ' Only a module that itself contributes light outputs reports the overflow: two
            ' modules with 10 light outputs each total 20 > 16, so both fail, while a module with
            ' none passes.
            If 16 < totalLightOutputs AndAlso currentModuleInfo.LightOutputs.Count > 0 Then
                ' Argument {0} is the limit 16 and {1} is the project-wide total.
                Throw New InvalidConfigurationException(String.Format("Light outputs needed ({1}) are over limits and the maximum number is {0}.", 16, totalLightOutputs))
            End If

            ' Same rule for sunblind outputs: the total must exceed 16 and this module must define
            ' at least one.
            If 16 < totalSunblindOutputs AndAlso currentModuleInfo.SunblindOutputs.Count > 0 Then
                Throw New InvalidConfigurationException(String.Format("Sunblind outputs needed ({1}) are over limits and the maximum number is {0}.", 16, totalSunblindOutputs))
            End If
        End Sub
    End Class

End Namespace
