' Represents one input of a light-and-sunblind module as a project resource. InitializeProperties
' creates its named properties and marks which ones stay out of the binary stream. ModuleInputInfo
' is loaded on demand: the code follows the first relation that targets this resource back to the
' module resource, looks that module up by its ModuleIdentifier, and applies the input whose name
' matches ProgrammerName through ConfigureProperties. InsertIntoProject finds the matching module
' in a target project, or creates it, and then finds the input there with the same ProgrammerName.
' It copies this resource onto that input only when allowed to.
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.CodeLibrary
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Shapes.Blocks.ShortStack
Imports Braretix.Shared.Properties


Namespace Configuration.ShortStack


    <Serializable()>
    <DefaultResourceMode(ResourceMode.Dynamic Or ResourceMode.MultipleIndexes Or ResourceMode.MultipleResources Or ResourceMode.InactiveAllowed Or ResourceMode.SharingAllowed)>
    <ResourceConfigurationInfo("LightSunblindInput")>
    <ResourceBlockInfo(GetType(ShortStackLightSunblindModuleInput))>
    <IncludeInStatistics(True)>
    <System.ComponentModel.Description("Light Sunblind Input")>
    Public Class ShortStackLightAndSunblindModuleInputResource
        Inherits ShortStackObjectResource
        Implements ICustomProjectResourceInsertion

#Region "Constructors"

        Public Sub New(index As Integer)
            MyBase.New(index)
        End Sub

        ''' <summary>
        ''' Deserialization constructor; follow-up work belongs in OnAfterSerialization, as the
        ''' existing note says.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
            ' Do not add code here, use OnAfterSerialization
        End Sub

#End Region

#Region "Members"

        ''' <summary>
        ''' Not serialized; after loading it is rebuilt through the lazy getter of ModuleInputInfo.
        ''' </summary>
        <NonSerialized()> Private m_ModuleInputInfo As ModuleInputInfo
        <NonSerialized()> Private m_IsStub As Boolean

#End Region

#Region "Properties"

        Public ReadOnly Property ModuleNumber As ScalarProperty
            Get
                Return DirectCast(Properties("ModuleNumber"), ScalarProperty)
            End Get
        End Property

        Public ReadOnly Property InputNumber As ScalarProperty
            Get
                Return DirectCast(Properties("InputNumber"), ScalarProperty)
            End Get
        End Property

        Public ReadOnly Property TypeId As ScalarProperty
            Get
                Return DirectCast(Properties("TypeId"), ScalarProperty)
            End Get
        End Property

        Public ReadOnly Property IsNewModuleInput As BooleanProperty
            Get
                Return DirectCast(Properties("IsNewModuleInput"), BooleanProperty)
            End Get
        End Property

        Public Property ModuleInputInfo As ModuleInputInfo
            Get
                ' A load is attempted on every read while the field is still Nothing. If there is
                ' no relation, no known module or no name match, the getter returns Nothing.
                If (Me.m_ModuleInputInfo Is Nothing) Then
                    ' Is loaded from another resource
                    ReadModuleInputConfigurationFromFile()
                End If
                Return Me.m_ModuleInputInfo
            End Get
            Set(ByVal value As ModuleInputInfo)
                Me.m_ModuleInputInfo = value
            End Set
        End Property

        Public ReadOnly Property ObjectType As ScalarProperty
            Get
                Return DirectCast(Properties("ObjectType"), ScalarProperty)
            End Get
        End Property

        Public ReadOnly Property ProgrammerName As StringProperty
            Get
                Return DirectCast(Properties("ProgrammerName"), StringProperty)
            End Get
        End Property

        Public ReadOnly Property ModuleIdentifier As ScalarProperty
            Get
                Return DirectCast(Properties("ModuleIdentifier"), ScalarProperty)
            End Get
        End Property

#End Region


#Region "Methods - Initialization"

        ''' <summary>
        ''' The typed accessors look properties up by name and cast them, so every property must be
        ''' added here before any accessor is used below.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            Properties.Add(New ScalarProperty(Me, "ModuleNumber", ScalarPropertyType.UnsignedInteger8Bits))
            Properties.Add(New ScalarProperty(Me, "InputNumber", ScalarPropertyType.UnsignedInteger8Bits))
            Properties.Add(New ScalarProperty(Me, "ObjectType", ScalarPropertyType.UnsignedInteger8Bits))
            Properties.Add(New StringProperty(Me, "ProgrammerName"))
            Properties.Add(New ScalarProperty(Me, "TypeId", ScalarPropertyType.UnsignedInteger8Bits))
            Properties.Add(New BooleanProperty(Me, "IsNewModuleInput"))
            Properties.Add(New ScalarProperty(Me, "ModuleIdentifier", ScalarPropertyType.SignedInteger8Bits))

            ' The flag starts from IsNew and is neither serialized nor binary-streamed. Of these
            ' properties, only ModuleNumber and InputNumber stay in the binary stream.
            IsNewModuleInput.Value = IsNew
            ObjectType.IncludeInBinaryStream = False
            TypeId.IncludeInBinaryStream = False
            IsNewModuleInput.IncludeInBinaryStream = False
            IsNewModuleInput.CanBeSerialized = False
            ProgrammerName.IncludeInBinaryStream = False
            ' ModuleIdentifier defaults to -1 until a module identifier is assigned.
            ModuleIdentifier.Value = -1
            ModuleIdentifier.IncludeInBinaryStream = False

            ModuleNumber.KeepDefaultOnClone = True

            ' Saves once all defaults and flags are set.
            Save()

        End Sub

        ''' <summary>
        ''' The info is stored first, then applied by the manager together with the current
        ''' new-input flag, then converted to the project's measurement system. The flag is cleared
        ''' last, so later calls treat the input as already configured.
        ''' </summary>
        Public Sub ConfigureProperties(ByVal moduleInputInfo As ModuleInputInfo)
            Me.ModuleInputInfo = moduleInputInfo
            LightAndSunblindModuleManager.ConfigureResourceProperties(Me, moduleInputInfo.ModuleInputProperties, IsNewModuleInput.Value)
            ChangeMeasurementSystem(ResourceManager.Project.MeasurementSystem)
            IsNewModuleInput.Value = False

        End Sub

        ''' <summary>
        ''' Reloads and reapplies the module input configuration on every call, even when
        ''' ModuleInputInfo is already set, before the base class gathers the data.
        ''' </summary>
        Public Overrides Function GetConfigurationData() As IResourceConfigurationData
            'ModuleInputInfo is loaded on demand...
            ReadModuleInputConfigurationFromFile()
            Return MyBase.GetConfigurationData()
        End Function

        Private Sub ReadModuleInputConfigurationFromFile()
            ' A resource that no relation targets has no module to read from, so it is left
            ' unchanged.
            If (GetRelationsAsTarget().Count = 0) Then
                Exit Sub
            End If

            ' Only the first targeting relation is used, and its source must be a
            ' ShortStackLightAndSunblindModuleResource or the cast throws. That module's
            ' ModuleIdentifier selects the module info.
            Dim lightAndSunblindModule As LightAndSunblindModuleInfo = LightAndSunblindModuleManager.GetLightAndSunblindModule(CInt(DirectCast(GetRelationsAsTarget()(0).FromResource, ShortStackLightAndSunblindModuleResource).ModuleIdentifier.Value))
            If (lightAndSunblindModule Is Nothing) Then
                Exit Sub
            End If
            Dim moduleInputs As List(Of ModuleInputInfo) = lightAndSunblindModule.ModuleInputs
            For Each moduleInput As ModuleInputInfo In moduleInputs
                ' Names are compared case-insensitively, and the first match is applied; if none
                ' matches, nothing changes.
                If (moduleInput.Name.Equals(ProgrammerName.Value, StringComparison.InvariantCultureIgnoreCase)) Then
                    ConfigureProperties(moduleInput)
                    Exit Sub
                End If
            Next

        End Sub

        '  Are there Module number gpl resource? when input is selected on the module.
        Public Function GetModuleNameToDisplay() As String

            ' Returns the name of the first resource that relates to this one, or an empty string
            ' when none does.
            If GetRelationsAsTarget.Count > 0 Then
                Return GetRelationsAsTarget()(0).FromResource.Name
            End If

            Return String.Empty
        End Function

#End Region

        Public Function InsertIntoProject(ByVal placeHolderInsertHelper As CodeSnippetPlaceHolderInsertHelper, ByVal prj As Project, ByVal preferredIndex As Integer, ByVal overrideConfiguration As Boolean) As CustomProjectResourceInsertionResult Implements ICustomProjectResourceInsertion.InsertIntoProject
            ' Looks up the module in the target project by this resource's ModuleIdentifier.
            Dim lightSunblindModule = LightAndSunblindModuleManager.GetLightAndSunblindModuleResource(ModuleIdentifier.Value, prj.ResourceManager)

            Dim lightSunblingInput As ShortStackLightAndSunblindModuleInputResource = Nothing
            Dim lightSunblindModuleCreated As ShortStackLightAndSunblindModuleResource = Nothing
            If (lightSunblindModule Is Nothing) Then
                ' If the target project lacks the module, a new module resource is created and
                ' registered. It is given this input's ModuleIdentifier and ModuleNumber and saved
                ' before its inputs are searched.
                lightSunblindModuleCreated = DirectCast(prj.ResourceManager.CreateNextResource(GetType(ShortStackLightAndSunblindModuleResource), Nothing, String.Empty, True), ShortStackLightAndSunblindModuleResource)
                prj.ResourceManager.AddResourceInfo(lightSunblindModuleCreated)
                lightSunblindModuleCreated.ModuleIdentifier.Value = ModuleIdentifier.Value
                lightSunblindModuleCreated.Number.Value = ModuleNumber.Value
                lightSunblindModuleCreated.Save()
                lightSunblingInput = FindInputFromModule(lightSunblindModuleCreated)
            Else
                lightSunblingInput = FindInputFromModule(lightSunblindModule)
            End If

            Dim inserted As Boolean = False
            ' When no input with the same ProgrammerName exists under the module, the result
            ' carries Nothing and inserted stays False.
            If lightSunblingInput IsNot Nothing Then
                ' An existing input is overwritten only when overrideConfiguration is set or the
                ' snippet created that input. Its incoming bindings are disposed first, then this
                ' resource is copied onto it.
                If (overrideConfiguration OrElse placeHolderInsertHelper.IsSnippetCreatedResource(lightSunblingInput)) Then
                    ObjectPropertyBindingHelper.DisposeContainerIncommingBindings(lightSunblingInput, True)
                    CopyTo(lightSunblingInput)
                    inserted = True
                End If

            End If

            ' The found input is returned even when nothing was copied, with inserted telling the
            ' caller whether the copy happened.
            Return New CustomProjectResourceInsertionResult(lightSunblingInput, inserted)


        End Function

        Private Function FindInputFromModule(ByVal lightSunblindModule As ShortStackLightAndSunblindModuleResource) As ShortStackLightAndSunblindModuleInputResource

            ' Scans only the module's outgoing relations to input resources and returns the first
            ' one whose ProgrammerName matches, ignoring case, or Nothing.
            For Each rel As ResourceRelationship In lightSunblindModule.GetRelationsAsSource(GetType(ShortStackLightAndSunblindModuleInputResource))
                If (String.Equals(DirectCast(rel.ToResource, ShortStackLightAndSunblindModuleInputResource).ProgrammerName.Value, Me.ProgrammerName.Value, StringComparison.InvariantCultureIgnoreCase)) Then
                    Return DirectCast(rel.ToResource, ShortStackLightAndSunblindModuleInputResource)
                End If
            Next

            Return Nothing
        End Function

    End Class

End Namespace
