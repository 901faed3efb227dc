' Models a BACnet light output as a project resource whose typed properties are registered in
' InitializeProperties and read back by name from the Properties collection. The resource is the
' target of a relation from a BacnetLightAndSunblindModuleResource and the source of a
' single-ownership relation to a BacnetLightOutputObjectResource, which GetObjectResource creates
' on demand. Light output metadata is looked up through LightAndSunblindModuleManager by module
' identifier, matched to ProgrammerName ignoring case, and applied by ConfigureProperties. The
' LightOutputInfo getter, GetConfigurationData and OnDeserializationProcessCompleted all reach
' that lookup. ReverseAction is never written on its own; it is carried in bit 0 of Options in
' both directions.
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Shapes.Blocks.Bacnet

Namespace Configuration.Bacnet

<Serializable>
<System.ComponentModel.Description("Light Output")>
<IncludeInStatistics(True)>
<DefaultResourceMode(ResourceMode.Dynamic Or ResourceMode.InactiveAllowed Or
                              ResourceMode.SharingAllowed Or
                              ResourceMode.MultipleResources Or
                              ResourceMode.MultipleIndexes)>
<ResourceConfigurationInfo("LightOutput")>
<ResourceBlockInfo(GetType(BacnetLightOutput))>
Public Class BacnetLightOutputResource
    Inherits BacnetResource
    Implements ICustomProjectResourceInsertion

#Region " Public Properties "

    ''' <summary>
    ''' Every accessor below fetches a property by its registered name and casts it, so a name or
    ''' type that differs from the matching Add call in InitializeProperties fails at run time.
    ''' </summary>
    Public ReadOnly Property ModuleNumber As ScalarProperty
        Get
            Return CType(Properties("ModuleNumber"), ScalarProperty)
        End Get
    End Property

    Public ReadOnly Property OutputNumber As ScalarProperty
        Get
            Return CType(Properties("OutputNumber"), ScalarProperty)
        End Get
    End Property

    Public ReadOnly Property OutputType As EnumerationProperty(Of LightAndSunblindOutputType)
        Get
            Return CType(Properties("OutputType"), EnumerationProperty(Of LightAndSunblindOutputType))
        End Get
    End Property

    Public ReadOnly Property FadeTime As ScalarProperty
        Get
            Return CType(Properties("FadeTime"), ScalarProperty)
        End Get
    End Property

    Public ReadOnly Property DimmingManagement As ScalarProperty
        Get
            Return CType(Properties("DimmingManagement"), ScalarProperty)
        End Get
    End Property

    Public ReadOnly Property DefaultAction As ScalarProperty
        Get
            Return CType(Properties("DefaultAction"), ScalarProperty)
        End Get
    End Property

    Public ReadOnly Property Options As BitFieldProperty
        Get
            Return CType(Properties("Options"), BitFieldProperty)
        End Get
    End Property

    Public ReadOnly Property ReverseAction As BooleanProperty
        Get
            Return CType(Properties("ReverseAction"), BooleanProperty)
        End Get
    End Property

    ''' <summary>
    ''' TypeId, IsNewLightOutput, ObjectType, ProgrammerName and ModuleIdentifier are all kept out
    ''' of the binary stream in InitializeProperties.
    ''' </summary>
    Public ReadOnly Property TypeId As ScalarProperty
        Get
            Return CType(Properties("TypeId"), ScalarProperty)
        End Get
    End Property

    Public ReadOnly Property IsNewLightOutput As BooleanProperty
        Get
            Return CType(Properties("IsNewLightOutput"), BooleanProperty)
        End Get
    End Property

    ''' <summary>
    ''' Lazily loaded: a match in ReadLightOutputConfigurationFromFile calls ConfigureProperties,
    ''' which fills m_LightOutputInfo through this setter. With no module relation or no matching
    ''' name the getter returns Nothing, and every later read tries the lookup again.
    ''' </summary>
    Public Property LightOutputInfo As LightOutputInfo
        Get
            If (m_LightOutputInfo Is Nothing) Then
                ReadLightOutputConfigurationFromFile()
            End If

            Return m_LightOutputInfo
        End Get

        Set(value As LightOutputInfo)
            ' Only stores the value; it does not reconfigure any properties, unlike
            ' ConfigureProperties.
            m_LightOutputInfo = value
        End Set
    End Property

    Public ReadOnly Property ObjectType As ScalarProperty
        Get
            Return CType(Properties("ObjectType"), ScalarProperty)
        End Get
    End Property

    Public ReadOnly Property ProgrammerName As StringProperty
        Get
            Return CType(Properties("ProgrammerName"), StringProperty)
        End Get
    End Property

    Public ReadOnly Property ModuleIdentifier As ScalarProperty
        Get
            Return CType(Properties("ModuleIdentifier"), ScalarProperty)
        End Get
    End Property
#End Region

#Region " Private Variables "

    ''' <summary>
    ''' Not persisted, so after deserialization it stays Nothing until the getter or
    ''' OnDeserializationProcessCompleted loads it again.
    ''' </summary>
    <NonSerialized>
    Private m_LightOutputInfo As LightOutputInfo


#End Region

#Region " Constructors "

    ''' <summary>
    ''' An index of -1 makes GetObjectResource hand out a detached object resource instead of a
    ''' related one.
    ''' </summary>
    Public Sub New(index As Integer)

        MyBase.New(index)
    End Sub

    Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)

        MyBase.New(info, context)
    End Sub

#End Region

#Region " Protected Methods "

    ''' <summary>
    ''' Registers all properties, including a 64-bit Reserved slot that has no accessor, then sets
    ''' the flags that decide what is persisted and what goes into binary data.
    ''' </summary>
    Protected Overrides Sub InitializeProperties()

        MyBase.Properties.Add(New ScalarProperty(Me, "ModuleNumber", ScalarPropertyType.UnsignedInteger8Bits))
        MyBase.Properties.Add(New ScalarProperty(Me, "OutputNumber", ScalarPropertyType.UnsignedInteger8Bits))
        MyBase.Properties.Add(New EnumerationProperty(Of LightAndSunblindOutputType)(Me, "OutputType", 1))
        MyBase.Properties.Add(New ScalarProperty(Me, "DimmingManagement", ScalarPropertyType.UnsignedInteger8Bits))
        MyBase.Properties.Add(New ScalarWithUnitsProperty(Me, "FadeTime", ScalarPropertyType.UnsignedInteger32Bits))
        MyBase.Properties.Add(New ScalarWithUnitsProperty(Me, "DefaultAction", ScalarPropertyType.Real32Bits))
        MyBase.Properties.Add(New BitFieldProperty(Me, "Options", 8))
        MyBase.Properties.Add(New ScalarProperty(Me, "Reserved", ScalarPropertyType.UnsignedInteger64Bits))
        MyBase.Properties.Add(New StringProperty(Me, "ProgrammerName"))
        MyBase.Properties.Add(New ScalarProperty(Me, "TypeId", ScalarPropertyType.UnsignedInteger8Bits))
        MyBase.Properties.Add(New BooleanProperty(Me, "IsNewLightOutput"))
        MyBase.Properties.Add(New ScalarProperty(Me, "ObjectType", ScalarPropertyType.UnsignedInteger8Bits))
        MyBase.Properties.Add(New ScalarProperty(Me, "ModuleIdentifier", ScalarPropertyType.SignedInteger8Bits))
        MyBase.Properties.Add(New BooleanProperty(Me, "ReverseAction"))

        ' Records whether the resource is freshly created, so the first ConfigureProperties call
        ' can treat it as new; the flag is neither serialized nor streamed.
        Me.IsNewLightOutput.Value = Me.IsNew
        TypeId.IncludeInBinaryStream = False
        IsNewLightOutput.IncludeInBinaryStream = False
        IsNewLightOutput.CanBeSerialized = False
        ObjectType.IncludeInBinaryStream = False
        ProgrammerName.IncludeInBinaryStream = False
        ' Starts at -1 until a module identifier is assigned, for example by InsertIntoProject's
        ' caller or by configuration.
        ModuleIdentifier.Value = -1
        ModuleIdentifier.IncludeInBinaryStream = False
        ModuleNumber.KeepDefaultOnClone = True

        ' ReverseAction has no storage of its own; DeserializeProperty and
        ' WriteDataPropertyToStream map it to bit 0 of Options.
        ReverseAction.CanBeSerialized = False
        ReverseAction.IncludeInBinaryStream = False

        MyBase.Save()
    End Sub
#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Order matters: store the info, let the manager configure the properties while
    ''' IsNewLightOutput still holds its value, push ObjectType to the object resource, and convert
    ''' units. The flag is cleared last so later calls treat the resource as existing.
    ''' </summary>
    Public Sub ConfigureProperties(lightOutputInfo As LightOutputInfo)

        Me.LightOutputInfo = lightOutputInfo

        ' Configure the resource according to the light and sunblind output info.
        LightAndSunblindModuleManager.ConfigureResourceProperties(Me, lightOutputInfo.LightOutputProperties, Me.IsNewLightOutput.Value)

        ' GetObjectResource may create and relate the object resource here if it does not exist
        ' yet.
        GetObjectResource().ObjectType.Value = ObjectType.Value
        ' Needs a non-null ResourceManager with a project, because the project's measurement
        ' system is read here.
        ChangeMeasurementSystem(Me.ResourceManager.Project.MeasurementSystem)

        ' the reading of the configuration file is completed.
        Me.IsNewLightOutput.Value = False
    End Sub

    ''' <summary>
    ''' Reloads the module definition first so the bytes reflect the current light output info. If
    ''' the base resource yields N bytes and the object resource yields M bytes, the result has N+M
    ''' bytes, with this resource's bytes first. Both results must implement
    ''' IBinaryResourceConfigurationData or the casts throw.
    ''' </summary>
    Public Overrides Function GetConfigurationData() As IResourceConfigurationData
        ReadLightOutputConfigurationFromFile()

        Dim blocksConfigurationData As New List(Of Byte)()

        blocksConfigurationData.AddRange(CType(MyBase.GetConfigurationData(), IBinaryResourceConfigurationData).BinaryData)
        blocksConfigurationData.AddRange(CType(GetObjectResource().GetConfigurationData(), IBinaryResourceConfigurationData).BinaryData)

        Return New BinaryResourceConfigurationData(blocksConfigurationData.ToArray())
    End Function

    ''' <summary>
    ''' Returns without changes when nothing relates to this resource as target. Only the first
    ''' incoming relation is consulted, and only the first output whose name matches is applied.
    ''' </summary>
    Private Sub ReadLightOutputConfigurationFromFile()

        ' ModuleIdentifier is a number that comes from the values of the light and sunblind modules enum.
        Dim lightSunblindModuleInfo As LightAndSunblindModuleInfo

        If Me.GetRelationsAsTarget().Count = 0 Then
            Return
        Else
            ' The first incoming relation must come from a BacnetLightAndSunblindModuleResource,
            ' otherwise the CType throws.
            Dim objectResource = CType(Me.GetRelationsAsTarget()(0).FromResource, BacnetLightAndSunblindModuleResource)
            ' Uses the module resource's identifier, not this resource's own ModuleIdentifier,
            ' which is what OnDeserializationProcessCompleted uses.
            lightSunblindModuleInfo = LightAndSunblindModuleManager.GetLightAndSunblindModule(CInt(objectResource.ModuleIdentifier.Value))
        End If

        If (lightSunblindModuleInfo IsNot Nothing) Then
            For Each lightOutputInfo As LightOutputInfo In lightSunblindModuleInfo.LightOutputs

                ' Names are compared with the invariant culture, ignoring case, so "Light1"
                ' matches "LIGHT1".
                If lightOutputInfo.Name.Equals(ProgrammerName.Value, StringComparison.InvariantCultureIgnoreCase) Then
                    ConfigureProperties(lightOutputInfo)
                    Return
                End If

            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns the name of the first resource that relates to this one, or an empty string when
    ''' there is none.
    ''' </summary>
    Public Function GetModuleNameToDisplay() As String
        If (Me.GetRelationsAsTarget().Count > 0) Then
            Return Me.GetRelationsAsTarget()(0).FromResource.Name
        End If

        Return String.Empty
    End Function

    ''' <summary>
    ''' Retrieves the reference to the "sub" resource (BacnetLightOutputObjectResource) from the resource manager.
    ''' If it does not exist, create it (new instance).
    ''' </summary>
    ''' <returns>The reference to the sub resource.</returns>
    Public Function GetObjectResource() As BacnetLightOutputObjectResource

        ' A resource with Index -1 gets a new, unsaved object resource on every call; it is
        ' neither registered nor related, so changes to it are not kept.
        If (Me.Index = -1) Then
            Return New BacnetLightOutputObjectResource(-1)
        End If

        Dim objectResource As BacnetLightOutputObjectResource

        ' When none exists, one is created inactive at the same index and named from this class's
        ' Description attribute plus Index+1. For example, Index 2 gives "Light Output 3". The
        ' SingleOwnership relation lets later calls find it through the else branch, so only one
        ' is created.
        If Me.GetRelationsAsSource(GetType(BacnetLightOutputObjectResource)).Count = 0 Then
            Dim descriptionAttribute As ComponentModel.DescriptionAttribute = CType(Attribute.GetCustomAttribute(MyBase.GetType(), GetType(ComponentModel.DescriptionAttribute), False), ComponentModel.DescriptionAttribute)

            objectResource = CType(Me.ResourceManager.CreateInactiveResource(GetType(BacnetLightOutputObjectResource), Me.Index), BacnetLightOutputObjectResource)
            objectResource.ObjectName.Value = String.Format("{0} {1}", descriptionAttribute.Description, Me.Index + 1)
            objectResource.Visible.Value = (Me.Index >= 0)
            objectResource.Save()
            Me.ResourceManager.AddRelation(Me, objectResource, ResourceRelationshipType.SingleOwnership)
        Else
            objectResource = CType(Me.GetRelationsAsSource(GetType(BacnetLightOutputObjectResource))(0).ToResource, BacnetLightOutputObjectResource)
        End If

        Return objectResource
    End Function
#End Region

#Region " ICustomProjectResourceInsertion Members "

    ''' <summary>
    ''' Looks in the target project for a module whose ModuleIdentifier and Number equal this
    ''' resource's ModuleIdentifier and ModuleNumber, and creates one if none matches. It then looks
    ''' up the output under that module by ProgrammerName and copies this resource onto it only when
    ''' overriding or when the snippet created it. The result may hold Nothing, in which case
    ''' overridden is False.
    ''' </summary>
    Public Function InsertIntoProject(placeHolderInsertHelper As Model.CodeLibrary.CodeSnippetPlaceHolderInsertHelper, prj As Project, preferredIndex As Integer, overrideConfiguration As Boolean) As CustomProjectResourceInsertionResult Implements ICustomProjectResourceInsertion.InsertIntoProject

        Dim lightSunblindModule As BacnetLightAndSunblindModuleResource = Nothing

        For Each resource As BacnetLightAndSunblindModuleResource In prj.ResourceManager.GetResources(GetType(BacnetLightAndSunblindModuleResource), True)

            If (resource.ModuleIdentifier.Value = ModuleIdentifier.Value AndAlso
               resource.Number.Value = ModuleNumber.Value) Then
                lightSunblindModule = resource
                Exit For
            End If

        Next

        Dim resLightOutput As BacnetLightOutputResource = Nothing

        Dim resLightSunblindModule As BacnetLightAndSunblindModuleResource = Nothing

        If (lightSunblindModule Is Nothing) Then
            resLightSunblindModule = CType(prj.ResourceManager.CreateNextResource(GetType(BacnetLightAndSunblindModuleResource), Nothing, String.Empty, True), BacnetLightAndSunblindModuleResource)
            prj.ResourceManager.AddResourceInfo(resLightSunblindModule)
            resLightSunblindModule.ModuleIdentifier.Value = ModuleIdentifier.Value
            resLightSunblindModule.Number.Value = ModuleNumber.Value
            resLightSunblindModule.Save()
            resLightOutput = FindLightOutputFromModule(resLightSunblindModule)
        Else
            resLightOutput = FindLightOutputFromModule(lightSunblindModule)
        End If

        Dim overridden As Boolean = False

        If (resLightOutput IsNot Nothing) Then
            If (overrideConfiguration OrElse
                placeHolderInsertHelper.IsSnippetCreatedResource(resLightOutput)) Then
                ' Incoming bindings on the target are disposed before CopyTo overwrites its
                ' configuration.
                Braretix.Shared.Properties.ObjectPropertyBindingHelper.DisposeContainerIncommingBindings(resLightOutput, True)
                CopyTo(resLightOutput)
                overridden = True
            End If
        End If

        Return New CustomProjectResourceInsertionResult(resLightOutput, overridden)
    End Function

    ''' <summary>
    ''' Scans only the module's outgoing relations to light outputs and returns the first one whose
    ''' ProgrammerName matches ignoring case, or Nothing.
    ''' </summary>
    Private Function FindLightOutputFromModule(lightSunblindModule As BacnetLightAndSunblindModuleResource) As BacnetLightOutputResource
        ' Find if a light output with the same programmer name is already present among the 
        ' project resources.
        For Each rel As ResourceRelationship In lightSunblindModule.GetRelationsAsSource(GetType(BacnetLightOutputResource))

            If String.Equals(CType(rel.ToResource, BacnetLightOutputResource).ProgrammerName.Value, ProgrammerName.Value, StringComparison.InvariantCultureIgnoreCase) Then
                Return CType(rel.ToResource, BacnetLightOutputResource)
            End If

        Next
        Return Nothing
    End Function
#End Region

#Region " Overriden Methods "

    ''' <summary>
    ''' Checks the base resource first, then the object resource. Calling GetObjectResource here can
    ''' create and relate the object resource as a side effect.
    ''' </summary>
    Public Overrides Function HasChanged() As Boolean

        If (MyBase.HasChanged()) Then
            Return True
        End If

        Dim objectRes = GetObjectResource()

        If (objectRes IsNot Nothing) Then
            Return objectRes.HasChanged()
        End If

        Return False
    End Function

    ''' <summary>
    ''' If no format can be generated, the previously assigned ResourceFormat is left unchanged.
    ''' </summary>
    Protected Overrides Sub InternalSave()
        MyBase.InternalSave()

        Dim format = GenerateResourceFormat()

        If (format IsNot Nothing) Then
            ResourceFormat = format
        End If
    End Sub

    ''' <summary>
    ''' Unlike GetObjectResource, this never creates the object resource; it returns Nothing when
    ''' there is no relation.
    ''' </summary>
    Public Function GenerateResourceFormat() As Shapes.Blocks.PortFormat

        Dim objectResource = CType(GetRelationsAsSource(GetType(BacnetLightOutputObjectResource)).FirstOrDefault()?.ToResource, BacnetLightOutputObjectResource)

        If (objectResource Is Nothing) Then
            Return Nothing
        End If

        Dim format As Shapes.Blocks.PortFormat = Nothing

        ' The first true case wins: an ObjectType of 1 yields an ON/OFF boolean format even when a
        ' unit is present. Otherwise a unit yields an engineering-units format from its integer
        ' value, and with neither the result is Nothing.
        Select Case True

            Case objectResource.ObjectType.Value = 1

                format = New Shapes.Blocks.BooleanFormat("ON", "OFF")

            Case objectResource.ObjectUnit IsNot Nothing

                format = New Shapes.Blocks.EngineeringUnitsFormat(CType(CInt(objectResource.ObjectUnit.Value), Braretix.Network.Data.Units.EngineeringUnits))

        End Select

        Return format

    End Function


#End Region


#Region " Protected Methods "
    ''' <summary>
    ''' After the base reads Options, bit 0 is copied into ReverseAction and saved, since
    ''' ReverseAction itself is never serialized.
    ''' </summary>
    Protected Overrides Sub DeserializeProperty(prop As Braretix.Shared.Properties.ObjectProperty, info As System.Runtime.Serialization.SerializationInfo)
        MyBase.DeserializeProperty(prop, info)
        ' In order for the legacy project to be properly migrated - even with the legacy data being inherantly broken, we need to deserialize the action reverse status from the options bit field.
        If prop Is Options Then

            ReverseAction.Value = Me.Options.Value(0).Value
            ReverseAction.Save()
        End If
    End Sub

    ''' <summary>
    ''' Before Options is written, bit 0 is refreshed from ReverseAction and saved, so the streamed
    ''' bit field carries the current reverse state.
    ''' </summary>
    Protected Overrides Sub WriteDataPropertyToStream(stream As IO.MemoryStream, prop As ResourceProperty)
        ' In order to serialize the custom "deserialized" property "reverse action", we must write it to the options bit field
        If prop Is Options Then

            Me.Options.Value(0).Value = Me.ReverseAction.Value
            Me.Options.Save()
        End If

        MyBase.WriteDataPropertyToStream(stream, prop)
    End Sub

    ''' <summary>
    ''' Uses this resource's own ModuleIdentifier to find the module definition. The Finally block
    ''' makes sure the base handler runs even on the early return or on an exception.
    ''' </summary>
    Protected Overrides Sub OnDeserializationProcessCompleted(context As Braretix.Shared.Serialization.DeserializationStreamingContext)
        Try
            If (Me.ResourceManager Is Nothing) Then
                '' This may happen because we are now calling this event not only for the block but also every properties/fields the object contains.
                '' When the project/resource is created specifically like in a blank project or by cloning, the resource manager is always NULL.
                Return
            End If

            Dim lightSunblindModuleInfo As LightAndSunblindModuleInfo = LightAndSunblindModuleManager.GetLightAndSunblindModule(CInt(ModuleIdentifier.Value))
            If (lightSunblindModuleInfo Is Nothing = False) Then

                ' SingleOrDefault throws if two outputs match the name ignoring case; with no
                ' match, properties are left as deserialized.
                Dim lightOutputInfo As LightOutputInfo = System.Linq.Enumerable.SingleOrDefault(lightSunblindModuleInfo.LightOutputs, Function(info) info.Name.Equals(ProgrammerName.Value, StringComparison.InvariantCultureIgnoreCase))
                ' Save still runs when a module is found but no output matches.
                If (lightOutputInfo Is Nothing = False) Then

                    ConfigureProperties(lightOutputInfo)

                End If
                ' Insure that the modified properties when reading the light and sunblind module are serialized as binary data.
                Me.Save()
            End If

        Finally
            MyBase.OnDeserializationProcessCompleted(context)
        End Try
    End Sub


#End Region
End Class

End Namespace
