' Represents one input of a light and sunblind module. The input is the target of a relation from
' its module resource and the single owner of a BacnetLightAndSunblindModuleInputObjectResource,
' which GetObjectResource creates on first use. Input settings are found by matching
' ProgrammerName against the module's input list from LightAndSunblindModuleManager and are then
' applied by ConfigureProperties. ResourceFormat and the object's ObjectUnit are kept in step in
' both directions: InternalSave writes an "ST" EnumFormat from the key, and OnPropertyChanged
' writes the key back. InsertIntoProject finds or creates the owning module by identifier and
' number, then copies this input's settings onto that module's matching input.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.CodeLibrary
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.Target
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.Bacnet
Imports Braretix.Shared.Properties

Namespace Configuration.Bacnet

    <Serializable()>
    <Description("Light Sunblind Input")>
    <IncludeInStatistics(True)>
    <DefaultResourceMode(ResourceMode.MultipleIndexes Or ResourceMode.MultipleResources Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed Or ResourceMode.Dynamic)>
    <ResourceConfigurationInfo("LightSunblindInput")>
    <ResourceBlockInfo(GetType(BacnetLightSunblindModuleInput))>
    Public Class BacnetLightAndSunblindModuleInputResource
        Inherits BacnetResource
        Implements ICustomProjectResourceInsertion


        Public ReadOnly Property ModuleNumber As ScalarProperty
            Get
                Return Me.Properties.Item("ModuleNumber")
            End Get
        End Property

        Public ReadOnly Property InputNumber As ScalarProperty
            Get
                Return Me.Properties.Item("InputNumber")
            End Get
        End Property

        Public ReadOnly Property TypeId As ScalarProperty
            Get
                Return Me.Properties.Item("TypeId")
            End Get
        End Property

        Public ReadOnly Property IsNewModuleInput As BooleanProperty
            Get
                Return Me.Properties.Item("IsNewModuleInput")
            End Get
        End Property

        <NonSerialized()>
        Private m_ModuleInputInfo As ModuleInputInfo
        Public Property ModuleInputInfo As ModuleInputInfo
            Get
                ' If no module relation or no matching input exists, the field stays Nothing, and
                ' each later read tries the lookup again.
                If m_ModuleInputInfo Is Nothing Then
                    ReadModuleInputConfigurationFromFile()
                End If
                Return m_ModuleInputInfo
            End Get
            Set(value As ModuleInputInfo)
                m_ModuleInputInfo = value
            End Set
        End Property

        Public ReadOnly Property ObjectType As ScalarProperty
            Get
                Return Me.Properties.Item("ObjectType")
            End Get
        End Property

        Public ReadOnly Property ProgrammerName As StringProperty
            Get
                Return Me.Properties.Item("ProgrammerName")
            End Get
        End Property

        Public ReadOnly Property ModuleIdentifier As ScalarProperty
            Get
                Return Me.Properties.Item("ModuleIdentifier")
            End Get
        End Property

        Public Sub New(ByVal index As Integer)
            MyBase.New(index)
        End Sub

        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        Protected Overrides Sub InitializeProperties()
            Me.Properties.Add(New ScalarProperty(Me, "ModuleNumber", ScalarPropertyType.UnsignedInteger8Bits))
            Me.Properties.Add(New ScalarProperty(Me, "InputNumber", ScalarPropertyType.UnsignedInteger8Bits))
            Me.Properties.Add(New StringProperty(Me, "ProgrammerName"))
            Me.Properties.Add(New ScalarProperty(Me, "TypeId", ScalarPropertyType.UnsignedInteger8Bits))
            Me.Properties.Add(New BooleanProperty(Me, "IsNewModuleInput"))
            Me.Properties.Add(New ScalarProperty(Me, "ObjectType", ScalarPropertyType.UnsignedInteger8Bits))
            Me.Properties.Add(New ScalarProperty(Me, "ModuleIdentifier", ScalarPropertyType.SignedInteger8Bits))
            ' IsNewModuleInput starts from IsNew and is neither serialized nor streamed;
            ' ConfigureProperties passes it to the manager and then clears it.
            Me.IsNewModuleInput.Value = Me.IsNew
            Me.TypeId.IncludeInBinaryStream = False
            Me.IsNewModuleInput.IncludeInBinaryStream = False
            Me.IsNewModuleInput.CanBeSerialized = False
            Me.ObjectType.IncludeInBinaryStream = False
            Me.ProgrammerName.IncludeInBinaryStream = False
            ' -1 is the default module identifier in this signed 8-bit property; the identifier is
            ' used when matching modules in InsertIntoProject.
            Me.ModuleIdentifier.Value = -1
            Me.ModuleIdentifier.IncludeInBinaryStream = False
            ' ModuleNumber keeps its default value when the resource is cloned.
            Me.ModuleNumber.KeepDefaultOnClone = True
            Me.Save()
        End Sub


        ''' <summary>
        ''' The steps run in order: store the info, let the manager apply its properties, copy
        ''' ObjectType to the object resource (which GetObjectIdentifier reads), apply the project's
        ''' measurement system, and finally mark the input as no longer new.
        ''' </summary>
        Public Overloads Sub ConfigureProperties(moduleInputInfo As ModuleInputInfo)
            Me.ModuleInputInfo = moduleInputInfo
            LightAndSunblindModuleManager.ConfigureResourceProperties(Me, moduleInputInfo.ModuleInputProperties, Me.IsNewModuleInput.Value)
            Me.GetObjectResource().ObjectType.Value = Me.ObjectType.Value
            Me.ChangeMeasurementSystem(Me.ResourceManager.Project.MeasurementSystem)
            Me.IsNewModuleInput.Value = False
        End Sub

        Public Overrides Function GetConfigurationData() As IResourceConfigurationData
            ' Settings are re-read first, so the bytes reflect the current module definition;
            ' GetObjectResource may create the object resource if it is missing.
            ReadModuleInputConfigurationFromFile()
            Dim buffer As List(Of Byte) = New List(Of Byte)()
            ' The layout is this resource's own binary data followed directly by the object
            ' resource's data; both casts assume binary configuration data.
            buffer.AddRange(CType(MyBase.GetConfigurationData(), IBinaryResourceConfigurationData).BinaryData)
            buffer.AddRange(CType(GetObjectResource().GetConfigurationData(), IBinaryResourceConfigurationData).BinaryData)
            Return New BinaryResourceConfigurationData(buffer.ToArray())
        End Function

        Private Sub ReadModuleInputConfigurationFromFile()
            If GetRelationsAsTarget().Count <> 0 Then
                ' The first relation targeting this input is cast to the owning module resource,
                ' and that module's identifier selects the module definition.
                Dim moduleInfo As LightAndSunblindModuleInfo = LightAndSunblindModuleManager.GetLightAndSunblindModule(CInt(CType(GetRelationsAsTarget()(0).FromResource, BacnetLightAndSunblindModuleResource).ModuleIdentifier.Value))
                If moduleInfo IsNot Nothing Then
                    For Each inputInfo As ModuleInputInfo In moduleInfo.ModuleInputs
                        ' The name match ignores case and stops at the first hit; without a match,
                        ' no properties are changed.
                        If inputInfo.Name.Equals(Me.ProgrammerName.Value, StringComparison.InvariantCultureIgnoreCase) Then
                            ConfigureProperties(inputInfo)
                            Exit For
                        End If
                    Next
                End If
            End If
        End Sub

        Public Function GetModuleNameToDisplay() As String
            If Me.GetRelationsAsTarget().Count > 0 Then
                Return Me.GetRelationsAsTarget()(0).FromResource.Name
            Else
                ' An input with no owning module has an empty module name.
                Return String.Empty
            End If
        End Function

        Public Function GetObjectResource() As BacnetLightAndSunblindModuleInputObjectResource
            ' An index of -1 gives a detached object that is not registered or related and does
            ' not carry the name or visibility set below.
            If Me.Index = -1 Then
                Return New BacnetLightAndSunblindModuleInputObjectResource(-1)
            End If
            If GetRelationsAsSource(GetType(BacnetLightAndSunblindModuleInputObjectResource)).Count() = 0 Then
                Dim description As DescriptionAttribute = CType(Attribute.GetCustomAttribute(Me.GetType(), GetType(DescriptionAttribute), False), DescriptionAttribute)
                ' The object is created inactive at the same index as this input and named from
                ' this class's Description, e.g. "Light Sunblind Input 3" for index 2.
                Dim objResource As BacnetLightAndSunblindModuleInputObjectResource = CType(ResourceManager.CreateInactiveResource(GetType(BacnetLightAndSunblindModuleInputObjectResource), Index), BacnetLightAndSunblindModuleInputObjectResource)
                objResource.ObjectName.Value = String.Format("{0} {1}", description.Description, Index + 1)
                objResource.Visible.Value = (Index >= 0)
                objResource.Save()
                ' SingleOwnership ties the object to this input; later calls find it through this
                ' relation instead of creating another one.
                ResourceManager.AddRelation(Me, objResource, ResourceRelationshipType.SingleOwnership)
                Return objResource
            End If
            Return CType(GetRelationsAsSource(GetType(BacnetLightAndSunblindModuleInputObjectResource))(0).ToResource, BacnetLightAndSunblindModuleInputObjectResource)
        End Function

        Public Function InsertIntoProject(ByVal placeHolderInsertHelper As CodeSnippetPlaceHolderInsertHelper, ByVal prj As Project, ByVal preferredIndex As Integer, ByVal overrideConfiguration As Boolean) As CustomProjectResourceInsertionResult Implements ICustomProjectResourceInsertion.InsertIntoProject
            Dim [module] As BacnetLightAndSunblindModuleResource = Nothing
            For Each res As BacnetLightAndSunblindModuleResource In prj.ResourceManager.GetResources(GetType(BacnetLightAndSunblindModuleResource), True)
                ' A module matches only when both ModuleIdentifier and Number equal this input's
                ' values; the first match is used.
                If res.ModuleIdentifier.Value = ModuleIdentifier.Value AndAlso res.Number.Value = ModuleNumber.Value Then
                    [module] = res
                    Exit For
                End If
            Next
            Dim moduleInput As BacnetLightAndSunblindModuleInputResource = Nothing
            Dim newModule As BacnetLightAndSunblindModuleResource = Nothing
            If [module] Is Nothing Then
                ' With no match, a module is created, registered, given this input's identifier
                ' and number, and saved before its inputs are searched.
                newModule = CType(prj.ResourceManager.CreateNextResource(GetType(BacnetLightAndSunblindModuleResource), Nothing, String.Empty, True), BacnetLightAndSunblindModuleResource)
                prj.ResourceManager.AddResourceInfo(newModule)
                newModule.ModuleIdentifier.Value = ModuleIdentifier.Value
                newModule.Number.Value = ModuleNumber.Value
                newModule.Save()
                moduleInput = FindInputFromModule(newModule)
            Else
                moduleInput = FindInputFromModule([module])
            End If
            Dim rc As Boolean = False
            If moduleInput IsNot Nothing Then
                ' Settings are copied only when the caller asks for an override or the input was
                ' created by the snippet; incoming bindings are disposed first. The result carries
                ' the found input, which may be Nothing, and whether a copy happened.
                If overrideConfiguration OrElse placeHolderInsertHelper.IsSnippetCreatedResource(moduleInput) Then
                    ObjectPropertyBindingHelper.DisposeContainerIncommingBindings(moduleInput, True)
                    CopyTo(moduleInput)
                    rc = True
                End If
            End If
            Return New CustomProjectResourceInsertionResult(moduleInput, rc)
        End Function

        Private Function FindInputFromModule(ByVal lightSunblindModule As BacnetLightAndSunblindModuleResource) As BacnetLightAndSunblindModuleInputResource
            ' Compares ProgrammerName without regard to case and returns the first matching input,
            ' or Nothing.
            For Each relationship As ResourceRelationship In lightSunblindModule.GetRelationsAsSource(GetType(BacnetLightAndSunblindModuleInputResource))
                If [String].Equals(CType(relationship.ToResource, BacnetLightAndSunblindModuleInputResource).ProgrammerName.Value, ProgrammerName.Value, StringComparison.InvariantCultureIgnoreCase) Then
                    Return CType(relationship.ToResource, BacnetLightAndSunblindModuleInputResource)
                End If
            Next
            Return Nothing
        End Function

        Public Overrides Sub ValidateConfiguration(ByVal platform As Platforms.Platform)
            MyBase.ValidateConfiguration(platform)
            ' With no owned object, no check is made; otherwise the 255 sentinel or a key that
            ' fails to resolve makes the configuration invalid.
            If GetRelationsAsSource(GetType(BacnetLightAndSunblindModuleInputObjectResource)).Count <> 0 Then
                Dim moduleInputObjectResource As BacnetLightAndSunblindModuleInputObjectResource = CType(GetRelationsAsSource(GetType(BacnetLightAndSunblindModuleInputObjectResource))(0).ToResource, BacnetLightAndSunblindModuleInputObjectResource)
                If moduleInputObjectResource IsNot Nothing Then
                    Dim enums As CustomEnumerations.Enumeration = Nothing
                    If moduleInputObjectResource.ObjectUnit.Value <> BacnetLightAndSunblindModuleInputObjectResource.InvalidEnumID Then
                        enums = (CType(Project.ResourceManager.CreateInactiveResource(GetType(StateTextResource), 0), StateTextResource).GetEnumerationFromKey(CStr(moduleInputObjectResource.ObjectUnit.Value)))
                    End If
                    If enums Is Nothing Then
                        Throw New InvalidConfigurationException("A valid enumeration must be configured for the Light Sunblind Input to work properly.")
                    End If
                End If
            End If
        End Sub


        Public Overrides Function HasChanged() As Boolean
            If MyBase.HasChanged() Then
                Return True
            End If
            ' GetObjectResource may create and relate the object resource as a side effect of this
            ' check.
            Dim moduleInputObjectResource As BacnetLightAndSunblindModuleInputObjectResource = GetObjectResource()
            If moduleInputObjectResource IsNot Nothing Then
                Return moduleInputObjectResource.HasChanged()
            End If
            Return False
        End Function

        Protected Overrides Sub InternalSave()
            MyBase.InternalSave()
            If GetRelationsAsSource(GetType(BacnetLightAndSunblindModuleInputObjectResource)).Count() <> 0 Then
                Dim moduleInputObjectResource As BacnetLightAndSunblindModuleInputObjectResource = CType(GetRelationsAsSource(GetType(BacnetLightAndSunblindModuleInputObjectResource))(0).ToResource, BacnetLightAndSunblindModuleInputObjectResource)
                ' ResourceFormat is set only for a real key, e.g. key 7 gives EnumFormat("ST",
                ' "7"); with the sentinel, the previous format is kept.
                If moduleInputObjectResource.ObjectUnit IsNot Nothing AndAlso moduleInputObjectResource.ObjectUnit.Value <> BacnetLightAndSunblindModuleInputObjectResource.InvalidEnumID Then
                    Me.ResourceFormat = New EnumFormat("ST", CStr(moduleInputObjectResource.ObjectUnit.Value))
                End If
            End If
        End Sub

        Protected Overrides Sub OnPropertyChanged(ByVal e As PropertyChangedEventArgs)
            MyBase.OnPropertyChanged(e)
            ' This is the reverse of InternalSave: a new "ST" EnumFormat writes its key into the
            ' object's ObjectUnit, and formats with other manager keys are ignored.
            If GetRelationsAsSource(GetType(BacnetLightAndSunblindModuleInputObjectResource)).Count() <> 0 AndAlso e.PropertyName = "ResourceFormat" AndAlso TypeOf e.NewValue Is EnumFormat Then
                Dim format As EnumFormat = CType(e.NewValue, EnumFormat)
                If format.ManagerKey = "ST" Then
                    Dim moduleInputObjectResource As BacnetLightAndSunblindModuleInputObjectResource = CType(GetRelationsAsSource(GetType(BacnetLightAndSunblindModuleInputObjectResource))(0).ToResource, BacnetLightAndSunblindModuleInputObjectResource)
                    ' The key string is converted with CDbl because ObjectUnit stores numbers;
                    ' that property is then saved on its own.
                    moduleInputObjectResource.ObjectUnit.Value = CDbl(format.EnumerationKey)
                    moduleInputObjectResource.ObjectUnit.Save()
                End If
            End If
        End Sub
    End Class
End Namespace
