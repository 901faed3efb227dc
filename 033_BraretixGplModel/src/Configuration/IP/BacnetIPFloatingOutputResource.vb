' Configures a floating output that drives a device through two hardware outputs on one I/O
' module, one to close and one to open, with pulse, deadband and drive-time parameters. Every
' setting lives in the inherited Properties collection, which InitializeProperties fills and the
' typed accessors read back by name. When either output selection changes, the ownership relation
' moves from the old hardware output to the new one, and both selectors are refreshed. Their
' choice lists come from GetAvailableHardwareOutputs, which reads the outputs of the I/O module
' that owns this resource. InsertIntoProject either reuses a matching resource or creates one in a
' module with room for a pair.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.CodeLibrary
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Shapes.Blocks.IP
Imports Braretix.Network.Data
Imports Braretix.Shared.Collections
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports System.Runtime.Serialization

Namespace Configuration.IP

    <Serializable(), PresentValueCompatible(True), Description("Floating Output"), IncludeInStatistics(True)>
    <ResourceConfigurationInfo("BacnetHardwareOutputFloating")>
    <ResourceBlockInfo(GetType(BacnetIPFloatingOutput))>
    <DefaultResourceMode(ResourceMode.All)>
    <ObjectXmlReader(GetType(BacnetIPFloatingOutputResourceXmlReader))>
    <ObjectXmlWriter(GetType(BacnetIPFloatingOutputResourceXmlWriter))>
    Public Class BacnetIPFloatingOutputResource
        Inherits IPResource
        Implements ICustomProjectResourceInsertion

#Region "Properties"

        ''' <summary>
        ''' Re-entrancy guard for OnResourcePropertyChanged. It is set while relations are moved and
        ''' selectors refreshed, so any nested change event raised during that work skips the
        ''' relation update. It is not serialized.
        ''' </summary>
        <NonSerialized>
        Private m_ManualChange As Boolean

        ''' <summary>
        ''' Holds the index of the hardware output used to close. -1 is the "None" entry that
        ''' GetAvailableHardwareOutputs always lists and ValidateConfiguration rejects. Its choices
        ''' come from OnQueryAvailableCloseOutputs.
        ''' </summary>
        <MergableProperty(False)>
        <XmlVisible(False)>
        <Category("Outputs Selection")>
        <DisplayName("Close output")>
        <DefaultValue(-1)>
        <CustomEnumProvider("OnQueryAvailableCloseOutputs", False, True)>
        Public ReadOnly Property CloseOutput As GenericProperty(Of Integer)
            Get
                Return DirectCast(Properties("CloseOutput"), GenericProperty(Of Integer))
            End Get
        End Property

        ''' <summary>
        ''' Counterpart of CloseOutput for the opening output. It uses the same -1 "None" value, and
        ''' its choices come from OnQueryAvailableOpenOutputs.
        ''' </summary>
        <MergableProperty(False)>
        <XmlVisible(False)>
        <Category("Outputs Selection")>
        <DisplayName("Open output")>
        <DefaultValue(-1)>
        <CustomEnumProvider("OnQueryAvailableOpenOutputs", False, True)>
        Public ReadOnly Property OpenOutput As GenericProperty(Of Integer)
            Get
                Return DirectCast(Properties("OpenOutput"), GenericProperty(Of Integer))
            End Get
        End Property


        ''' <summary>
        ''' Stored in seconds. InitializeProperties freezes the unit, so only the number can change.
        ''' </summary>
        <Category("Parameters")>
        <DisplayName("Min pulse on")>
        <DefaultValue(0.5)>
        Public ReadOnly Property MinPulseOn As PropertyWithUnits(Of Single)
            Get
                Return DirectCast(Properties("MinPulseOn"), PropertyWithUnits(Of Single))
            End Get
        End Property

        <Category("Parameters")>
        <DisplayName("Min pulse off")>
        <DefaultValue(10)>
        Public ReadOnly Property MinPulseOff As PropertyWithUnits(Of Single)
            Get
                Return DirectCast(Properties("MinPulseOff"), PropertyWithUnits(Of Single))
            End Get
        End Property

        ''' <summary>
        ''' The only parameter stored in percent rather than seconds, and its unit is frozen too.
        ''' </summary>
        <Category("Parameters")>
        <DisplayName("Resync deadband")>
        <DefaultValue(5)>
        Public ReadOnly Property ResyncDeadBand As PropertyWithUnits(Of Single)
            Get
                Return DirectCast(Properties("ResyncDeadBand"), PropertyWithUnits(Of Single))
            End Get
        End Property

        <Category("Parameters")>
        <DisplayName("Drive time")>
        <DefaultValue(95)>
        Public ReadOnly Property DriveTime As PropertyWithUnits(Of Single)
            Get
                Return DirectCast(Properties("DriveTime"), PropertyWithUnits(Of Single))
            End Get
        End Property


        ''' <summary>
        ''' Has no DefaultValue attribute, unlike the timing parameters above.
        ''' </summary>
        <Category("Parameters")>
        <DisplayName("On init resync")>
        Public ReadOnly Property InitSyncMode As GenericProperty(Of BacnetIPFloatingOutputSyncMode)
            Get
                Return DirectCast(Properties("InitSyncMode"), GenericProperty(Of BacnetIPFloatingOutputSyncMode))
            End Get
        End Property

        ''' <summary>
        ''' Bound by reflection to this object's "Name" member rather than stored separately. It is
        ''' excluded from serialization and XML, and resetting it gives an empty string.
        ''' </summary>
        <Category("General")>
        <DisplayName("Object name")>
        <SerializableProperty(False)>
        <XmlVisible(False)>
        Public ReadOnly Property ObjectName As ReflectionMemberProperty(Of String)
            Get
                Return DirectCast(Properties("ObjectName"), ReflectionMemberProperty(Of String))
            End Get
        End Property

#End Region

#Region "Constructos"

        Public Sub New(index As Integer)
            MyBase.New(index)
        End Sub

        ''' <summary>
        ''' Deserialization constructor. The base restores the state; m_ManualChange starts False
        ''' because it is not serialized.
        ''' </summary>
        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region "Properties initialization"

        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()
            ' The base properties must exist first, because ObjectName is placed just before
            ' ObjectDescription rather than appended, so it shows ahead of it in the collection
            ' order.
            Properties.Insert(Properties.IndexOf(ObjectDescription), New ReflectionMemberProperty(Of String)(Me, "ObjectName", "Name"))
            Properties.Add(New GenericProperty(Of Integer)(Me, "CloseOutput"))
            Properties.Add(New GenericProperty(Of Integer)(Me, "OpenOutput"))
            Properties.Add(New PropertyWithUnits(Of Single)(Me, "MinPulseOn", Network.Data.Units.EngineeringUnits.UNITS_SECONDS))
            Properties.Add(New PropertyWithUnits(Of Single)(Me, "MinPulseOff", Network.Data.Units.EngineeringUnits.UNITS_SECONDS))
            Properties.Add(New PropertyWithUnits(Of Single)(Me, "ResyncDeadBand", Network.Data.Units.EngineeringUnits.UNITS_PERCENT))
            Properties.Add(New PropertyWithUnits(Of Single)(Me, "DriveTime", Network.Data.Units.EngineeringUnits.UNITS_SECONDS))
            Properties.Add(New GenericProperty(Of BacnetIPFloatingOutputSyncMode)(Me, "InitSyncMode"))

            ' Freezing the units keeps the seconds and percent fixed for these parameters.
            MinPulseOff.FreezeUnits = True
            DriveTime.FreezeUnits = True
            MinPulseOn.FreezeUnits = True
            ResyncDeadBand.FreezeUnits = True

            CloseOutput.KeepDefaultOnClone = True
            OpenOutput.KeepDefaultOnClone = True

            ' A reset of ObjectName clears the name instead of restoring some other value.
            ObjectName.PropertyResetValue = String.Empty

            Save()
        End Sub


#End Region

#Region "Initialization"

        Protected Overrides Sub InternalSetupResource()
            MyBase.InternalSetupResource()

        End Sub

#End Region

#Region "Updates"

        Protected Overrides Sub OnPropertyChanged(e As PropertyChangedEventArgs)
            MyBase.OnPropertyChanged(e)

        End Sub

        Protected Overrides Sub OnResourcePropertyChanged(ByVal e As ResourcePropertyChangedEventArgs)
            Dim inhibitAutoCheck As Boolean

            ' The relation update is skipped in three cases: during a nested change, while
            ' deserializing, and during the intermediate step of a renumber. In those cases only
            ' the base handler runs.
            If Not m_ManualChange AndAlso Not Deserializing AndAlso ResourceRenumberStatus <> ResourceRenumberStatus.IntermediateStep Then
                m_ManualChange = True
                Try
                    ' Because inhibitAutoCheck is always True here, the test below depends only on
                    ' whether the changed property is one of the two output selectors.
                    inhibitAutoCheck = True

                    ' Example: changing CloseOutput from 3 to 5 removes the relation to hardware
                    ' output 3 and then adds one to output 5. If either index has no matching
                    ' resource, the helper skips that step silently.
                    If (inhibitAutoCheck AndAlso e.Property Is CloseOutput) OrElse (inhibitAutoCheck AndAlso e.Property Is OpenOutput) Then
                        'Update output-resource link 
                        RemoveHardwareOutputResourceRelation(CInt(e.OldValue))
                        AddHardwareOutputResourceRelation(CInt(e.NewValue))

                        ' Refresh the lists of selectable outputs
                        UpdateCustomEnumProviders(ConfigurationAction.Assign)

                    End If

                Finally
                    ' Resets the guard even when a relation call throws, so later changes are
                    ' still handled.
                    m_ManualChange = False
                End Try
            End If

            ' The base handler runs for every change, whether or not the relations were updated
            ' above.
            MyBase.OnResourcePropertyChanged(e)
        End Sub

        ''' <summary>
        ''' Notify the output selection properties so their available values are refreshed
        ''' </summary>
        Private Sub UpdateCustomEnumProviders(ByVal action As ConfigurationAction)

            ' Both selectors are notified whichever one changed, so both choice lists are
            ' requeried.
            OpenOutput.NotifyValueChanged(OpenOutput, Nothing)
            CloseOutput.NotifyValueChanged(CloseOutput, Nothing)

        End Sub

        Public Overrides Sub ValidateConfiguration(ByVal platform As Platform)
            MyBase.ValidateConfiguration(platform)

            ' Close is checked before open, so when neither output is chosen only the close-output
            ' error is raised.
            If CloseOutput.Value = -1 Then
                Throw New InvalidConfigurationException(Model.My.Resources.Model_Strings.NeuronChipFloatingOutput_ValidateConfiguration_InvalidCloseOutput)
            End If

            If OpenOutput.Value = -1 Then
                Throw New InvalidConfigurationException(Model.My.Resources.Model_Strings.NeuronChipFloatingOutput_ValidateConfiguration_InvalidOpenOutput)
            End If
        End Sub

        ''' <summary>
        ''' Create the relation with the selected Output resource
        ''' </summary>
        ''' <param name="index"></param>
        Private Sub AddHardwareOutputResourceRelation(ByVal index As Integer)

            ' Does nothing without a resource manager or without a resource at the index. The
            ' relation makes this floating output the single owner of that hardware output.
            Dim hwInput As BacnetIPHardwareOutputResource = GetHardwareOutputResource(index)

            If ResourceManager IsNot Nothing Then
                If hwInput IsNot Nothing Then
                    ResourceManager.AddRelation(Me, hwInput, ResourceRelationshipType.SingleOwnership)
                End If
            End If

        End Sub

        ''' <summary>
        ''' Remove the old relation with the selected Output resource
        ''' </summary>
        ''' <param name="index"></param>
        Private Sub RemoveHardwareOutputResourceRelation(ByVal index As Integer)

            ' Removes the same pair that AddHardwareOutputResourceRelation creates.
            ' OnResourcePropertyChanged calls this before the add, using the old value.
            Dim hwInput As BacnetIPHardwareOutputResource = GetHardwareOutputResource(index)

            If ResourceManager IsNot Nothing Then
                If hwInput IsNot Nothing Then
                    ResourceManager.RemoveRelation(Me, hwInput)
                End If
            End If

        End Sub

#End Region

#Region "Helpers"

        ''' <summary>
        ''' Get the open Output configured for this resource. 
        ''' </summary>
        ''' <returns>The open Output resource</returns>
        Public Function GetOpenOutputResource() As BacnetIPHardwareOutputResource
            ' Returns Nothing when there is no resource manager or GetResourceInfo finds no
            ' hardware output at the index.
            Return GetHardwareOutputResource(OpenOutput.Value)
        End Function

        ''' <summary>
        ''' Get the close Output configured for this resource. 
        ''' </summary>
        ''' <returns>The close Output resource</returns>
        Public Function GetCloseOutputResource() As BacnetIPHardwareOutputResource
            Return GetHardwareOutputResource(CloseOutput.Value)
        End Function

        ''' <summary>
        ''' Get the Output resource matching the given index 
        ''' </summary>
        ''' <returns>The output resource</returns>
        ''' <param name="index">the index of the resource to retrieve</param>
        Public Function GetHardwareOutputResource(index As Integer) As BacnetIPHardwareOutputResource
            If ResourceManager Is Nothing Then
                Return Nothing
            Else
                Return CType(ResourceManager.GetResourceInfo(GetType(BacnetIPHardwareOutputResource), index), BacnetIPHardwareOutputResource)
            End If
        End Function

        ''' <summary>
        ''' Retrieve the I/O module associated with this Floating Output.
        ''' </summary>
        Public Function GetIOModuleResource() As BacnetIPIOModuleResource
            Dim relations As List(Of ResourceRelationship)

            ' Looks for relations where an I/O module is the source and this resource is the
            ' target, as InsertIntoProject creates them. Zero or several matches both give
            ' Nothing.
            relations = GetRelationsAsTarget(GetType(BacnetIPIOModuleResource))

            If relations Is Nothing OrElse relations.Count <> 1 Then
                Return Nothing
            Else
                Return CType(relations(0).FromResource, BacnetIPIOModuleResource)
            End If
        End Function

        ''' <summary>
        ''' Called by name through the CustomEnumProvider attribute. The current selection is passed
        ''' so it stays listed even though it is already in use.
        ''' </summary>
        Protected Function OnQueryAvailableOpenOutputs() As List(Of PropertyEnumMember)
            Return GetAvailableHardwareOutputs(GetOpenOutputResource())
        End Function

        Protected Function OnQueryAvailableCloseOutputs() As List(Of PropertyEnumMember)
            Return GetAvailableHardwareOutputs(GetCloseOutputResource())
        End Function

        ''' <summary>
        ''' Returns the choices for one selector, starting with "None" (-1). Without an owning
        ''' module, "None" is the only entry.
        ''' </summary>
        Private Function GetAvailableHardwareOutputs(currentOutputResource As BacnetIPHardwareOutputResource) As List(Of PropertyEnumMember)
            Dim result As New List(Of PropertyEnumMember)
            Dim ioModule As BacnetIPIOModuleResource
            Dim outputs As List(Of BacnetIPHardwareOutputResource)

            result.Add(New PropertyEnumMember(-1, "None"))

            ioModule = GetIOModuleResource()
            If ioModule IsNot Nothing Then
                outputs = ioModule.GetOutputResources()
                For Each output As BacnetIPHardwareOutputResource In outputs
                    ' An output is listed if it supports floating and is not already set to
                    ' floating, or if it is this selector's current output. Example: the module
                    ' has outputs 0 to 3, all floating-capable; output 1 is floating elsewhere and
                    ' output 2 is the current close output. The close list is then None, 0, 2 and
                    ' 3.
                    If (output.SupportsSignalType(BacnetIPOutputSignalType.Floating) AndAlso output.SignalType.Value <> BacnetIPOutputSignalType.Floating) OrElse
                       (currentOutputResource IsNot Nothing AndAlso output Is currentOutputResource) Then
                        ' The entry's value is the output index, which is what CloseOutput and
                        ' OpenOutput store.
                        result.Add(New PropertyEnumMember(output.Index, output.GetDefaultNameToDisplay()))
                    End If
                Next
            End If

            Return result
        End Function

        ''' <summary>
        ''' Retrieve the display name of the associated I/O module.
        ''' </summary>
        Public Function GetModuleNameToDisplay() As String
            Dim ioModule As BacnetIPIOModuleResource

            ioModule = GetIOModuleResource()
            If ioModule IsNot Nothing Then
                Return ioModule.Name
            End If

            Return String.Empty
        End Function

        ''' <summary>
        ''' Retrieve the display name of the close output.
        ''' </summary>
        Public Function GetCloseOutputNameToDisplay() As String
            Dim output As BacnetIPHardwareOutputResource

            output = GetCloseOutputResource()
            If output IsNot Nothing Then
                Return output.Name
            End If

            Return String.Empty
        End Function

        ''' <summary>
        ''' Retrieve the display name of the open output.
        ''' </summary>
        Public Function GetOpenOutputNameToDisplay() As String
            Dim output As BacnetIPHardwareOutputResource

            output = GetOpenOutputResource()
            If output IsNot Nothing Then
                Return output.Name
            End If

            Return String.Empty
        End Function

        ''' <summary>
        ''' Retrieve the index of the parent module.
        ''' </summary>
        Public Function GetParentModuleNumber() As Integer
            Dim ioModule As BacnetIPIOModuleResource

            ioModule = GetIOModuleResource()
            If ioModule IsNot Nothing Then
                ' Returns the module index as a 1-based number, so module index 0 gives 1. Returns
                ' -1 when no module owns this resource.
                Return ioModule.Index + 1
            Else
                Return -1
            End If
        End Function

#End Region

#Region "ICustomProjectResourceInsertion"

        ''' <summary>
        ''' Places this floating output into the project. It reuses the resource already at this
        ''' Index when allowed; otherwise it creates one in a suitable I/O module, copies this
        ''' configuration and assigns two free outputs.
        ''' </summary>
        Public Function InsertIntoProject(placeHolderInsertHelper As CodeSnippetPlaceHolderInsertHelper, prj As Project, preferredIndex As Integer, overrideConfiguration As Boolean) As CustomProjectResourceInsertionResult Implements ICustomProjectResourceInsertion.InsertIntoProject
            Dim result As CustomProjectResourceInsertionResult
            Dim sharedResource As BacnetIPFloatingOutputResource
            Dim availableIO As List(Of BacnetIPIOModuleResource)
            Dim targetModule As BacnetIPIOModuleResource
            Dim targetOutput As BacnetIPFloatingOutputResource
            Dim candidatesOutputs As List(Of BacnetIPHardwareOutputResource)
            Dim selectedCloseOutput As BacnetIPHardwareOutputResource
            Dim selectedOpenOutput As BacnetIPHardwareOutputResource

            ' If we are already working with the same index, we don't need to reinsert ourselves
            sharedResource = CType(prj.ResourceManager.GetResourceInfo(GetType(BacnetIPFloatingOutputResource), Index, True), BacnetIPFloatingOutputResource)
            If sharedResource IsNot Nothing Then
                ' Reuse is allowed only when the indices match or the existing resource has no
                ' users. Example: Index 101 with preferredIndex 205 and an existing resource that
                ' has two users means a new resource is created.
                If Not (Index = preferredIndex OrElse sharedResource.ResourceUsers.Count = 0) Then
                    sharedResource = Nothing
                End If
            End If
            If sharedResource Is Nothing Then
                'search first available module without outputs
                availableIO = prj.ResourceManager.GetResources(Of BacnetIPIOModuleResource)(True)
                ' Keeps only modules that report enough free outputs for a floating pair.
                availableIO = availableIO.Where(Function(ioResource) ioResource.OutputAvailabilityForFloatingPair(True)).ToList()

                ' The hundreds digit of Index encodes the module, as creation below uses (module
                ' index + 1) * 100. Example: Index 205 gives baseline 1, so module 1 sorts first
                ' and the others follow in ascending index order.
                Dim baseline As Integer = Index \ 100 - 1
                availableIO.Sort(Function(resource1, resource2)
                                     If resource1.Index = baseline Then
                                         Return -1
                                     ElseIf resource2.Index = baseline Then
                                         Return 1
                                     End If

                                     Return Comparer(Of Integer).Default.Compare(resource1.Index, resource2.Index)
                                 End Function)

                ' With no usable module, nothing is created. The result carries the first existing
                ' floating output resource, or Nothing, and False.
                If availableIO.Count = 0 Then
                    ' Absolutely no available slot on I/O Modules! Return No Resource
                    result = New CustomProjectResourceInsertionResult(prj.ResourceManager.GetResources(Of BacnetIPFloatingOutputResource)(True).FirstOrDefault, False)
                Else
                    ' Create output resource and insert in first available IO module
                    targetModule = availableIO(0)
                    ' The numbering starts at (module index + 1) * 100, so a resource in module 2
                    ' is numbered from 300. This keeps the baseline rule above consistent.
                    targetOutput = CType(prj.ResourceManager.CreateNextResource(GetType(BacnetIPFloatingOutputResource), Nothing, String.Empty, True, 0, (targetModule.Index + 1) * 100), BacnetIPFloatingOutputResource)
                    ' Candidates are the module's outputs that are still unassigned and can be
                    ' floating.
                    candidatesOutputs = targetModule.GetOutputResources.Where(Function(output) output.SignalType.Value = BacnetIPOutputSignalType.Unassigned AndAlso output.SupportsSignalType(BacnetIPOutputSignalType.Floating)).ToList()


                    ObjectPropertyBindingHelper.DisposeContainerIncommingBindings(targetOutput, True)

                    ' CopyTo carries over this resource's settings. The module-to-resource
                    ' relation added next is what GetIOModuleResource later finds.
                    Me.CopyTo(targetOutput)
                    prj.ResourceManager.AddRelation(targetModule, targetOutput, ResourceRelationshipType.SingleOwnership)

                    ' Reuses the source's output numbers when they are still free in the target
                    ' module. Each chosen output is removed from the candidates, so the other
                    ' selector cannot take it.
                    selectedCloseOutput = candidatesOutputs.FirstOrDefault(Function(o) o.Index = CloseOutput.Value)
                    If selectedCloseOutput IsNot Nothing Then
                        candidatesOutputs.Remove(selectedCloseOutput)
                    End If

                    selectedOpenOutput = candidatesOutputs.FirstOrDefault(Function(o) o.Index = OpenOutput.Value)
                    If selectedOpenOutput IsNot Nothing Then
                        candidatesOutputs.Remove(selectedOpenOutput)
                    End If

                    ' Falls back to the first remaining candidate. The list must still hold an
                    ' entry here, otherwise indexing throws.
                    If selectedCloseOutput Is Nothing Then
                        selectedCloseOutput = candidatesOutputs(0)
                        candidatesOutputs.Remove(selectedCloseOutput)
                    End If

                    If selectedOpenOutput Is Nothing Then
                        selectedOpenOutput = candidatesOutputs(0)
                        candidatesOutputs.Remove(selectedOpenOutput)
                    End If

                    targetOutput.CloseOutput.Value = selectedCloseOutput.Index
                    targetOutput.OpenOutput.Value = selectedOpenOutput.Index

                    targetOutput.Save()
                    ' True is passed only on this creation path; the reuse and no-module paths
                    ' pass False.
                    result = New CustomProjectResourceInsertionResult(targetOutput, True)
                End If
            Else
                ' Using the current object
                result = New CustomProjectResourceInsertionResult(sharedResource, False)
            End If

            Return result
        End Function

        ''' <summary>
        ''' Checks a proposed pair of output indices. If either index is negative, such as the -1
        ''' "None" value, no check is made.
        ''' </summary>
        Public Sub ValidateOutputIndexPair(index1 As Integer, index2 As Integer)
            Dim minIndex As Integer
            Dim maxIndex As Integer
            Dim maxNumberOfResource As Integer
            Dim output1, output2 As BacnetIPHardwareOutputResource
            Dim relations1, relations2 As List(Of ResourceRelationship)
            Dim relation1, relation2 As ResourceRelationship

            minIndex = Math.Min(index1, index2)

            If minIndex >= 0 Then
                maxIndex = Math.Max(index1, index2)

                maxNumberOfResource = DevicePlatform.GetMaximumNumberOfResource(GetType(BacnetIPHardwareOutputResource))
                ' The message shows 1-based numbers. Example: with a platform maximum of 8,
                ' indices 3 and 8 fail with number '9' and the range [min: 1, max: 8].
                If maxIndex >= maxNumberOfResource Then
                    Throw New Exception(String.Format("Resource '{0}': The new number '{1}' is out of range [min: {2}, max: {3}].", ResourceManager.GetResourceDisplayName(Me.GetType), maxIndex + 1, 1, maxNumberOfResource))
                End If

                output1 = CType(ResourceManager.GetResourceInfo(GetType(BacnetIPHardwareOutputResource), index1, True), BacnetIPHardwareOutputResource)
                output2 = CType(ResourceManager.GetResourceInfo(GetType(BacnetIPHardwareOutputResource), index2, True), BacnetIPHardwareOutputResource)

                ' The module check runs only when both indices resolve to hardware outputs. Each
                ' output's owner is the first relation whose source is an I/O module.
                If output1 IsNot Nothing AndAlso output2 IsNot Nothing Then
                    relations1 = ResourceManager.GetRelationsAsTarget(output1)
                    relation1 = relations1.Where(Function(rel) rel.FromResource.GetType Is GetType(BacnetIPIOModuleResource)).FirstOrDefault

                    relations2 = ResourceManager.GetRelationsAsTarget(output2)
                    relation2 = relations2.Where(Function(rel) rel.FromResource.GetType Is GetType(BacnetIPIOModuleResource)).FirstOrDefault

                    ' Compares the two owning modules by reference, so the outputs must belong to
                    ' the same module instance.
                    If relation1.FromResource IsNot relation2.FromResource Then
                        Throw New Exception("For a Floating Output, both outputs must be assigned to the same I/O module.")
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' Always reports that this resource can be swapped.
        ''' </summary>
        Public Overrides Function CanBeSwapped() As Boolean
            Return True
        End Function

#End Region

        ''' <summary>
        ''' The values passed to UpdateCustomEnumProviders; OnResourcePropertyChanged passes Assign.
        ''' </summary>
        Private Enum ConfigurationAction
            Reset
            Assign
        End Enum

    End Class


End Namespace
