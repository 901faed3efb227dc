' Models a configurable IO module on an IP device and one output channel's description read from
' XML. The ModuleId property picks a module type from those the device platform supports; changing
' it deletes child input and output resources that don't fit and creates new ones. Each child's
' index is (module index + 1) * 100 plus its channel index, so renumbering the module rebases its
' children while keeping the low two digits. Floating output pairs are separate children that
' refer to two output channels by index; they survive a module change but lose references the new
' module cannot serve. The selectable source (internal, external or any), taken from the device
' template's IO module component, decides defaults and whether renumbering or swapping is allowed.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.Info
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks.IP
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml
Imports System.Xml

Namespace Configuration.IP
    <Serializable, ResourceBlockInfo(GetType(Shapes.Blocks.IP.IPSmartVueModule)), DefaultResourceMode(ResourceMode.Resource Or ResourceMode.ResourceConfig Or ResourceMode.ResourceInfo Or ResourceMode.ResourceUserDefinedParameters), ResourceConfigurationInfo("BacnetIOModule"), ObjectXmlReader(GetType(IPResourceXmlReader)), ObjectXmlWriter(GetType(IPResourceXmlWriter)), Description("IO Module")>
    Public Class BacnetIPIOModuleResource
        Inherits IPResource

        ''' <summary>
        ''' Width of each module's child index block; a module at index 2 owns children from 300
        ''' upward. The index arithmetic below repeats this 100 as a literal.
        ''' </summary>
        Public Const ModuleIndexOffset As Integer = 100
        ''' <summary>
        ''' Returned by GetDefaultIOModuleId for the Any source when the platform reports no
        ''' internal module.
        ''' </summary>
        Private Const DefaultExternalIOModuleId As Integer = 1

        ''' <summary>
        ''' Returned by GetModelNumber when there is no platform, no matching module or no model
        ''' entry.
        ''' </summary>
        Public Const UnknownModelNumber As Integer = &HFF

        ''' <summary>
        ''' Choices come from OnGetModuleIdEnumeration, so the list offered depends on the device
        ''' platform and the selectable module source.
        ''' </summary>
        <Category("General"), DisplayName("Module type"), AutoSaveProperty(True), DefaultValue(0), CustomEnumProvider("OnGetModuleIdEnumeration", False, True)>
        Public ReadOnly Property ModuleId As GenericProperty(Of Integer)
            Get
                Return CType(Properties.Item("ModuleId"), GenericProperty(Of Integer))
            End Get
        End Property

        ''' <summary>
        ''' Reflects this resource's Name member (set up in InitializeProperties) and is excluded
        ''' from XML and serialization.
        ''' </summary>
        <DisplayName("Object name"), Category("General"), XmlVisible(False), SerializableProperty(False)>
        Public ReadOnly Property ObjectName As ReflectionMemberProperty(Of String)
            Get
                Return CType(Properties.Item("ObjectName"), ReflectionMemberProperty(Of String))
            End Get
        End Property

        ''' <summary>
        ''' The index also sets the base of every child resource index created by this module.
        ''' </summary>
        Public Sub New(index As Integer)
            MyBase.New(index)
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' ObjectName is inserted at ObjectDescription's position so it is listed just before it.
        ''' ModuleId is appended, and Save is called once both exist.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            Properties.Insert(Properties.IndexOf(ObjectDescription), New ReflectionMemberProperty(Of String)(Me, "ObjectName", "Name"))
            Properties.Add(New GenericProperty(Of Integer)(Me, "ModuleId"))

            ObjectName.PropertyResetValue = String.Empty

            Save()
        End Sub

        ''' <summary>
        ''' Turns each supported module into an Id/Name pair for the ModuleId drop-down.
        ''' </summary>
        Protected Function OnGetModuleIdEnumeration() As List(Of PropertyEnumMember)
            Dim enumValues As New List(Of PropertyEnumMember)

            For Each ioModuleInfo As BacnetIPIOModuleInfo In GetSupportedModules()
                enumValues.Add(New PropertyEnumMember(ioModuleInfo.Id, ioModuleInfo.Name))
            Next

            Return enumValues
        End Function

        ''' <summary>
        ''' With no platform, every known module is offered. With one, the manager filters modules
        ''' by the IP platform and by the source from GetSelectableModuleSource.
        ''' </summary>
        Protected Function GetSupportedModules() As List(Of BacnetIPIOModuleInfo)
            If DevicePlatform IsNot Nothing Then
                Return BacnetIPIOModuleManager.GetSupportedIOModules(CType(DevicePlatform, IPPlatform), Me.GetSelectableModuleSource())
            End If
            Return BacnetIPIOModuleManager.IOModules.ToList()
        End Function

        ''' <summary>
        ''' Internal when the template has an internal module and is internal-only, or has one and
        ''' this is index 0. External when a component exists otherwise, and Any when there is no IP
        ''' platform or component. Example: internal module, not internal-only: index 0 gives
        ''' Internal, index 1 gives External.
        ''' </summary>
        Public Function GetSelectableModuleSource() As BacnetIPIOModuleSourceSelection
            Dim ioModuleComponent As IIOModuleComponent = TryCast(DevicePlatform, IPPlatform)?.DeviceTemplate.GetComponent(GetType(IIOModuleComponent))

            If ioModuleComponent IsNot Nothing Then
                If ioModuleComponent.HasInternalModule AndAlso ioModuleComponent.InternalOnly Then
                    Return BacnetIPIOModuleSourceSelection.Internal
                End If
                If ioModuleComponent.HasInternalModule AndAlso Index = 0 Then
                    Return BacnetIPIOModuleSourceSelection.Internal
                End If

                Return BacnetIPIOModuleSourceSelection.External
            End If

            Return BacnetIPIOModuleSourceSelection.Any
        End Function

        Public Function GetModelType() As String
            ' A Nothing ModuleId makes the comparison fail for every module, so the result falls
            ' back to an empty string.
            Dim moduleInfo As BacnetIPIOModuleInfo = GetSupportedModules().FirstOrDefault(Function(m) m.Id = ModuleId?.Value)
            Return If(moduleInfo?.ModelType, String.Empty)
        End Function

        Public Function GetModelNumber() As Integer
            If DevicePlatform Is Nothing Then
                Return UnknownModelNumber
            End If

            Dim moduleInfo = GetSupportedModules().FirstOrDefault(Function(m) m.Id = ModuleId?.Value)

            If moduleInfo Is Nothing Then
                Return UnknownModelNumber
            End If

            ' Only the first model of the matched module is consulted.
            Dim modelInfo = moduleInfo.Models.FirstOrDefault()

            Return If(modelInfo?.ModelNumber, UnknownModelNumber)
        End Function

        Protected Overrides Sub OnResourcePropertyChanged(e As ResourcePropertyChangedEventArgs)
            ' Children are rebuilt only for a ModuleId change made outside deserialization and
            ' with a resource manager present; every other change goes straight to the base
            ' handler.
            If Deserializing OrElse ResourceManager Is Nothing OrElse e.Property IsNot ModuleId Then
                MyBase.OnResourcePropertyChanged(e)
                Return
            End If

            ' Looks the new id up among all known modules, not only the supported ones.
            Dim newModuleInfo As BacnetIPIOModuleInfo = BacnetIPIOModuleManager.IOModules.FirstOrDefault(Function(info) info.Id = e.NewValue)

            If newModuleInfo Is Nothing Then
                ' An unknown id still drives the rebuild, using a placeholder description with id
                ' -1.
                newModuleInfo = New BacnetIPIOModuleInfo(-1, "Temp")
            End If

            ' Deletion runs before creation so children that don't fit the new module are removed
            ' first.
            DeleteInvalidResourceForModule(newModuleInfo)
            CreateInputResources(newModuleInfo)
            CreateOutputResources(newModuleInfo)

            MyBase.OnResourcePropertyChanged(e)
        End Sub

        ''' <summary>
        ''' Collects the children this module owns as relationship source, filtered to hardware
        ''' inputs.
        ''' </summary>
        Public Function GetInputResources() As List(Of BacnetIPHardwareInputResource)
            Dim inputResources As New List(Of BacnetIPHardwareInputResource)

            For Each relation As ResourceRelationship In GetRelationsAsSource(GetType(BacnetIPHardwareInputResource))
                inputResources.Add(relation.ToResource)
            Next

            Return inputResources
        End Function

        Public Function GetOutputResources() As List(Of BacnetIPHardwareOutputResource)
            Dim outputResources As New List(Of BacnetIPHardwareOutputResource)

            For Each relation As ResourceRelationship In GetRelationsAsSource(GetType(BacnetIPHardwareOutputResource))
                outputResources.Add(relation.ToResource)
            Next

            Return outputResources
        End Function

        Public Function GetFloatingOutputResources() As List(Of BacnetIPFloatingOutputResource)
            Dim outputResources As New List(Of BacnetIPFloatingOutputResource)

            For Each relation As ResourceRelationship In GetRelationsAsSource(GetType(BacnetIPFloatingOutputResource))
                outputResources.Add(relation.ToResource)
            Next

            Return outputResources
        End Function

        ''' <summary>
        ''' Every owned child starts as a deletion candidate. Inputs and outputs that match a
        ''' channel of the new module are spared, the others are deleted, and floating outputs are
        ''' kept but have invalid channel references cleared. Example: module index 0 owns input
        ''' 101; the new module lists input 1, so 101 stays.
        ''' </summary>
        Private Sub DeleteInvalidResourceForModule(moduleInfo As BacnetIPIOModuleInfo)
            Dim toBeDeleted As New List(Of IPResource)

            For Each relation As ResourceRelationship In ResourceManager.GetRelationsAsSource(Me)
                toBeDeleted.Add(relation.ToResource)
            Next

            For Each inputInfo As BacnetIPIOHardwareInputInfo In moduleInfo.Inputs
                Dim resId As Integer = inputInfo.Index
                ' Matching uses the index modulo 100 and the child's kind; Find spares only the
                ' first matching child per channel.
                Dim foundResource As IPResource = toBeDeleted.Find(Function(ByVal res As IPResource) TypeOf res Is BacnetIPHardwareInputResource AndAlso res.Index Mod 100 = resId)

                If foundResource IsNot Nothing Then toBeDeleted.Remove(foundResource)
            Next

            For Each outPutInfo As BacnetIPIOHardwareOutputInfo In moduleInfo.Outputs
                Dim resId As Integer = outPutInfo.Index
                Dim foundResource As IPResource = toBeDeleted.Find(Function(ByVal res As IPResource) TypeOf res Is BacnetIPHardwareOutputResource AndAlso res.Index Mod 100 = resId)

                If foundResource IsNot Nothing Then toBeDeleted.Remove(foundResource)
            Next

            ' Iterates over a snapshot because the list is modified inside the loop; afterwards
            ' only floating outputs remain in it.
            For Each resource In toBeDeleted.ToArray()
                If Not TypeOf resource Is BacnetIPFloatingOutputResource Then
                    resource.Delete()
                    toBeDeleted.Remove(resource)
                End If
            Next

            For Each res In toBeDeleted
                ' Open and close values are output channel indices, looked up in the new module's
                ' description.
                Dim closeOutputInfo = moduleInfo.GetOutputInfoFromIndex(CType(res, BacnetIPFloatingOutputResource).CloseOutput.Value)
                Dim openOutputInfo = moduleInfo.GetOutputInfoFromIndex(CType(res, BacnetIPFloatingOutputResource).OpenOutput.Value)

                If closeOutputInfo Is Nothing OrElse Not closeOutputInfo.SupportedSignalTypes.Contains(BacnetIPOutputSignalType.Floating) Then
                    ' -1 marks the slot as unassigned; OutputAvailabilityForFloatingPair counts
                    ' any negative slot as still needing an output.
                    CType(res, BacnetIPFloatingOutputResource).CloseOutput.Value = -1
                End If
                If openOutputInfo Is Nothing OrElse Not openOutputInfo.SupportedSignalTypes.Contains(BacnetIPOutputSignalType.Floating) Then
                    CType(res, BacnetIPFloatingOutputResource).OpenOutput.Value = -1
                End If
            Next
        End Sub

        ''' <summary>
        ''' Creates one inactive input child per channel, owned solely by this module. Example:
        ''' module index 2, channel 5 gives index 305.
        ''' </summary>
        Private Sub CreateInputResources(moduleInfo As BacnetIPIOModuleInfo)
            For Each inputInfo As BacnetIPIOHardwareInputInfo In moduleInfo.Inputs
                Dim io As BacnetIPHardwareInputResource = ResourceManager.CreateInactiveResource(GetType(BacnetIPHardwareInputResource), (Index + 1) * 100 + inputInfo.Index)

                ResourceManager.AddRelation(Me, io, ResourceRelationshipType.SingleOwnership)
                ' Each new input gets its initial signal interpretation right after being linked
                ' to the module.
                io.SetupInitialSupportedSignalInterpretation()
            Next
        End Sub

        ''' <summary>
        ''' Same numbering and ownership as inputs, with each output given its initial signal type.
        ''' </summary>
        Private Sub CreateOutputResources(moduleInfo As BacnetIPIOModuleInfo)
            For Each outputInfo As BacnetIPIOHardwareOutputInfo In moduleInfo.Outputs
                Dim io As BacnetIPHardwareOutputResource = ResourceManager.CreateInactiveResource(GetType(BacnetIPHardwareOutputResource), (Index + 1) * 100 + outputInfo.Index)

                ResourceManager.AddRelation(Me, io, ResourceRelationshipType.SingleOwnership)
                io.SetupInitialSupportedSignalType()
            Next
        End Sub

        Public Function CreateFloatingOutputResource() As BacnetIPFloatingOutputResource
            Dim floatingResource As BacnetIPFloatingOutputResource

            ' The last argument, (Index + 1) * 100, is the start of this module's child index
            ' block.
            floatingResource = ResourceManager.CreateNextResource(GetType(BacnetIPFloatingOutputResource), Nothing, String.Empty, True, 0, (Index + 1) * 100)
            ResourceManager.AddRelation(Me, floatingResource, ResourceRelationshipType.SingleOwnership)

            Return floatingResource
        End Function

        ''' <summary>
        ''' Counts floating-capable outputs considered free, then subtracts one per unset open or
        ''' close slot in existing floating outputs, since those pairs still need an output. True
        ''' means two remain for a new pair. Example: design mode, 4 unassigned outputs, one pair
        ''' with both slots unset: 4 - 2 = 2, so true.
        ''' </summary>
        Public Function OutputAvailabilityForFloatingPair(availableIfUnassigned As Boolean) As Boolean
            Dim missingOutput As Integer = 0

            For Each outputRes In GetOutputResources()

                ' We are testing a full pair, so the output should be able to output close and open.
                ' Since external IO modules do not currently have the ability to detect IO module,
                ' We assume that every IO Module has an output that supports both floating and 
                ' DualState/PWM modulation. Only the available output count will be fixed.
                If outputRes.SupportsSignalType(BacnetIPOutputSignalType.Floating) Then

                    If availableIfUnassigned Then
                        ' 1. Design mode - available outputs, is any dual mode output without signal type assigned.
                        missingOutput += If(outputRes.SignalType.Value = BacnetIPOutputSignalType.Unassigned, 1, 0)
                    Else
                        ' 2. Operating mode - available outputs, only the ones that aren't currently floating.
                        missingOutput += If(outputRes.SignalType.Value <> BacnetIPOutputSignalType.Floating, 1, 0)
                    End If
                End If
            Next

            For Each usedOutputRes In GetFloatingOutputResources()
                If usedOutputRes.OpenOutput.Value < 0 Then
                    missingOutput -= 1
                End If
                If usedOutputRes.CloseOutput.Value < 0 Then
                    missingOutput -= 1
                End If
            Next

            ' A floating pair needs two outputs, one to open and one to close.
            Return missingOutput >= 2
        End Function

        ''' <summary>
        ''' Rebases every child while keeping its channel digits. Example: child 103 of a module
        ''' moved to index 2 becomes 303. Each child is saved after its index changes.
        ''' </summary>
        Private Sub UpdateResourcesIndex(newIndex As Integer)
            Dim baseIndex As Integer = (newIndex + 1) * 100

            For Each relation In GetRelationsAsSource()
                ResourceManager.ChangeResourceIndex(relation.ToResource, baseIndex + (relation.ToResource.Index Mod 100))

                CType(relation.ToResource, ConfigurableResource).Save()
            Next
        End Sub

        Protected Overrides Sub OnIndexChanged(oldIndex As Integer, newIndex As Integer)
            MyBase.OnIndexChanged(oldIndex, newIndex)
            ' Runs after the base handler so children follow the module's new index.
            UpdateResourcesIndex(newIndex)
        End Sub

        ''' <summary>
        ''' Convenience overload that reads the platform and source from the resource itself.
        ''' </summary>
        Public Shared Function GetDefaultIOModuleId(resource As BacnetIPIOModuleResource) As Integer
            Return GetDefaultIOModuleId(resource.DevicePlatform, resource.GetSelectableModuleSource())
        End Function

        ''' <summary>
        ''' Any gives the internal module id if the template has one, else 1. Internal gives that
        ''' id, else 0. External gives 0 with no component or an internal-only one, else 1. Any
        ''' other source throws ArgumentException.
        ''' </summary>
        Public Shared Function GetDefaultIOModuleId(platform As Platform, source As BacnetIPIOModuleSourceSelection) As Integer
            Dim ioModuleComponent As IIOModuleComponent = TryCast(platform, IPPlatform)?.DeviceTemplate.GetComponent(GetType(IIOModuleComponent))

            Select Case source
                Case BacnetIPIOModuleSourceSelection.Any
                    ' The inner If turns a missing component into False, so InternalModuleId is
                    ' read only when the component exists.
                    Return If(If(ioModuleComponent?.HasInternalModule, False), ioModuleComponent.InternalModuleId, DefaultExternalIOModuleId)
                Case BacnetIPIOModuleSourceSelection.Internal
                    Return If(If(ioModuleComponent?.HasInternalModule, False), ioModuleComponent.InternalModuleId, 0)
                Case BacnetIPIOModuleSourceSelection.External
                    Return If(ioModuleComponent Is Nothing OrElse ioModuleComponent.InternalOnly, 0, 1)
                Case Else
                    Throw New ArgumentException($"Unsupported source ({source})", NameOf(source))
            End Select
        End Function

        Public Overrides Function CanBeRenumbered() As Boolean
            ' A module bound to the internal source keeps its number.
            Return MyBase.CanBeRenumbered() AndAlso Not GetSelectableModuleSource() = BacnetIPIOModuleSourceSelection.Internal
        End Function

        Public Overrides Function CanBeSwapped() As Boolean
            Return MyBase.CanBeSwapped AndAlso Not CType(GetSelectableModuleSource, BacnetIPIOModuleSourceSelection) = BacnetIPIOModuleSourceSelection.Internal
        End Function

        ''' <summary>
        ''' Rejects the change when the resource passed in resolves to the internal source. The
        ''' message quotes this resource's name and adds its default name in parentheses when the
        ''' two differ.
        ''' </summary>
        Public Overrides Sub ChangeResourceIndexValidation(resource As ResourceUsageInfo)
            MyBase.ChangeResourceIndexValidation(resource)

            If (CType(resource, BacnetIPIOModuleResource)).GetSelectableModuleSource() = BacnetIPIOModuleSourceSelection.Internal Then
                Dim name As String = Me.Name
                Dim defaultName As String = GetDefaultNameToDisplay()
                ' Not using "StringsEx.EqualsOrdinal(name, defaultName)" to keep the same formatting.
                Dim displayName As String = If(String.Equals(name, defaultName), $"""{name}""", $"""{name}"" ({defaultName})")

                Throw New Exception($"The resource {displayName} cannot use the number reserved for the internal IO module.")
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Describes one output channel of a module: its channel index, dual modes and the signal types
    ''' it accepts.
    ''' </summary>
    Public Class BacnetIPIOHardwareOutputInfo
        Private m_Index As Integer
        ''' <summary>
        ''' Exposed directly through SupportedSignalTypes; DeleteInvalidResourceForModule checks it
        ''' for Floating.
        ''' </summary>
        Private m_SupportedSignalTypes As New List(Of BacnetIPOutputSignalType)

        Private m_DigitalOutputDuoMode As BacnetIPDigitalOutputDuoMode
        Private m_PulseWidthModulationOutputDuoMode As BacnetIPDigitalOutputDuoMode

        Public ReadOnly Property Index As Integer
            Get
                Return m_Index
            End Get
        End Property

        Public ReadOnly Property SupportedSignalTypes As List(Of BacnetIPOutputSignalType)
            Get
                Return m_SupportedSignalTypes
            End Get
        End Property

        Public ReadOnly Property DigitalOutputDuoMode As BacnetIPDigitalOutputDuoMode
            Get
                Return m_DigitalOutputDuoMode
            End Get
        End Property

        Public ReadOnly Property PulseWidthModulationOutputDuoMode As BacnetIPDigitalOutputDuoMode
            Get
                Return m_PulseWidthModulationOutputDuoMode
            End Get
        End Property

        ''' <summary>
        ''' Leaves the supported list empty and both dual modes at their type defaults.
        ''' </summary>
        Public Sub New(index As Integer)
            m_Index = index
        End Sub

        ''' <summary>
        ''' A missing dual mode attribute falls back to NotSelectable. supportedSignalType is either
        ''' "all" or a comma-separated list of enum names.
        ''' </summary>
        Public Sub New(index As Integer, node As XmlNode)
            m_Index = index

            Me.m_DigitalOutputDuoMode = CType(System.Enum.Parse(GetType(BacnetIPDigitalOutputDuoMode), XmlTools.GetAttributeValue("dualDigitalMode", node, BacnetIPDigitalOutputDuoMode.NotSelectable)), BacnetIPDigitalOutputDuoMode)
            Me.m_PulseWidthModulationOutputDuoMode = CType(System.Enum.Parse(GetType(BacnetIPDigitalOutputDuoMode), XmlTools.GetAttributeValue("dualPulseWidthModulationMode", node, BacnetIPDigitalOutputDuoMode.NotSelectable)), BacnetIPDigitalOutputDuoMode)

            Dim supportedSignalType As String = XmlTools.GetAttributeValue("supportedSignalType", node, String.Empty)

            ' Matched after trimming and lowercasing; every enum value is added, Unassigned
            ' included.
            If supportedSignalType.Trim.ToLower = "all" Then
                m_SupportedSignalTypes.AddRange(System.Enum.GetValues(GetType(BacnetIPOutputSignalType)))
            Else
                ' Names parse case-insensitively and unknown ones are skipped. Example:
                ' "Floating,Bogus" yields Unassigned then Floating, and an empty attribute yields
                ' only Unassigned.
                Dim values As String() = supportedSignalType.Split({","c}, StringSplitOptions.RemoveEmptyEntries)
                Dim value As BacnetIPOutputSignalType

                For Each item In values
                    If System.Enum.TryParse(item, True, value) Then
                        m_SupportedSignalTypes.Add(value)
                    End If
                Next

                ' Unassigned is put first when absent, so a channel can always be left without a
                ' signal type.
                If Not m_SupportedSignalTypes.Contains(BacnetIPOutputSignalType.Unassigned) Then
                    m_SupportedSignalTypes.Insert(0, BacnetIPOutputSignalType.Unassigned)
                End If
            End If
        End Sub
    End Class
End Namespace
