' Defines a BACnet sunblind output resource that keeps its settings as named, typed properties in
' the base Properties collection and reads them back through cast accessors. Its configuration
' comes from a module description that LightAndSunblindModuleManager supplies, matched by module
' identifier and by the ProgrammerName of the output. It lazily creates and owns two child object
' resources, one for rotation and one for translation, and appends their binary configuration
' after its own. Each reverse-action boolean is kept in step with bit 0 of its matching options
' bit field, both on edits and on deserialization. Inserting into a project finds or creates the
' owning module, then copies this resource onto the matching output.
Imports System.Linq
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration.Bacnet.Resources
Imports System.Collections.Generic
Imports Braretix.Gpl.Model.Shapes.Blocks.Bacnet
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.CodeLibrary
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Serialization

Namespace Configuration.Bacnet
  ''' <summary>
  ''' The SunblindOutput resource.
  ''' </summary>
  <Serializable()>
  <Description("Sunblind Output")>
  <IncludeInStatistics(True)>
  <DefaultResourceMode(
    ResourceMode.MultipleIndexes Or ResourceMode.MultipleResources Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed Or
    ResourceMode.Dynamic)>
  <ResourceConfigurationInfo("SunblindOutput")>
  <ResourceBlockInfo(GetType(BacnetSunblindOutput))>
  Public Class BacnetSunblindOutputResource
    Inherits BacnetResource
    Implements ICustomProjectResourceInsertion

#Region "Properties exposed"
    ''' <summary>
    ''' Each accessor below looks up the property by the exact name registered in
    ''' InitializeProperties, so a renamed key must change in both places.
    ''' </summary>
    Public ReadOnly Property ModuleNumber() As ScalarProperty
      Get
        Return DirectCast(Properties.Item("ModuleNumber"), ScalarProperty)
      End Get
    End Property
    Public ReadOnly Property OutputNumber() As ScalarProperty
      Get
        Return DirectCast(Properties.Item("OutputNumber"), ScalarProperty)
      End Get
    End Property

    Public ReadOnly Property OutputType() As EnumerationProperty(Of LightAndSunblindOutputType)
      Get
        Return DirectCast(Properties.Item("OutputType"), EnumerationProperty(Of LightAndSunblindOutputType))
      End Get
    End Property

    Public ReadOnly Property TranslationTime() As ScalarWithUnitsProperty
      Get
        Return DirectCast(Properties.Item("TranslationTime"), ScalarWithUnitsProperty)
      End Get
    End Property

    Public ReadOnly Property TranslationDefaultAction() As ScalarWithUnitsProperty
      Get
        Return DirectCast(Properties.Item("TranslationDefaultAction"), ScalarWithUnitsProperty)
      End Get
    End Property

    Public ReadOnly Property RotationDefaultAction() As ScalarWithUnitsProperty
      Get
        Return DirectCast(Properties.Item("RotationDefaultAction"), ScalarWithUnitsProperty)
      End Get
    End Property

    Public ReadOnly Property TranslationOptions() As BitFieldProperty
      Get
        Return DirectCast(Properties.Item("TranslationOptions"), BitFieldProperty)
      End Get
    End Property
    Public ReadOnly Property TranslationMinPosition() As ScalarWithUnitsProperty
      Get
        Return DirectCast(Properties.Item("TranslationMinPosition"), ScalarWithUnitsProperty)
      End Get
    End Property
    Public ReadOnly Property TranslationMaxPosition() As ScalarWithUnitsProperty
      Get
        Return DirectCast(Properties.Item("TranslationMaxPosition"), ScalarWithUnitsProperty)
      End Get
    End Property
    Public ReadOnly Property RotationTime() As ScalarWithUnitsProperty
      Get
        Return DirectCast(Properties.Item("RotationTime"), ScalarWithUnitsProperty)
      End Get
    End Property

    Public ReadOnly Property RotationMinPosition() As ScalarWithUnitsProperty
      Get
        Return DirectCast(Properties.Item("RotationMinPosition"), ScalarWithUnitsProperty)
      End Get
    End Property
    Public ReadOnly Property RotationMaxPosition() As ScalarWithUnitsProperty
      Get
        Return DirectCast(Properties.Item("RotationMaxPosition"), ScalarWithUnitsProperty)
      End Get
    End Property

    Public ReadOnly Property RotationRealMinPosition() As ScalarWithUnitsProperty
      Get
        Return DirectCast(Properties.Item("RotationRealMinPosition"), ScalarWithUnitsProperty)
      End Get
    End Property

    Public ReadOnly Property RotationRealMaxPosition() As ScalarWithUnitsProperty
      Get
        Return DirectCast(Properties.Item("RotationRealMaxPosition"), ScalarWithUnitsProperty)
      End Get
    End Property

    Public ReadOnly Property RotationOptions() As BitFieldProperty
      Get
        Return DirectCast(Properties.Item("RotationOptions"), BitFieldProperty)
      End Get
    End Property

    Public ReadOnly Property RotationSteps() As ScalarWithUnitsProperty
      Get
        Return DirectCast(Properties.Item("RotationSteps"), ScalarWithUnitsProperty)
      End Get
    End Property

    Public ReadOnly Property RotationStepDelay() As ScalarWithUnitsProperty
      Get
        Return DirectCast(Properties.Item("RotationStepDelay"), ScalarWithUnitsProperty)
      End Get
    End Property

    Public ReadOnly Property BootDelay() As ScalarWithUnitsProperty
      Get
        Return DirectCast(Properties.Item("BootDelay"), ScalarWithUnitsProperty)
      End Get
    End Property

    Public ReadOnly Property TypeId() As ScalarProperty
      Get
        Return DirectCast(Properties.Item("TypeId"), ScalarProperty)
      End Get
    End Property

    Public ReadOnly Property ObjectType() As ScalarProperty
      Get
        Return DirectCast(Properties.Item("ObjectType"), ScalarProperty)
      End Get
    End Property

    Public ReadOnly Property IsNewSunblindOutput() As BooleanProperty
      Get
        Return DirectCast(Properties.Item("IsNewSunblindOutput"), BooleanProperty)
      End Get
    End Property
    ''' <summary>
    ''' Gets the SunblindOutput-Configuration.
    ''' </summary>
    ''' <value>The SunblindOutput configuration.</value>
    Public Property SunblindOutputInfo() As SunblindOutputInfo
      Get
        ' Reading this getter can have side effects: the lazy load runs ConfigureProperties, which
        ' rewrites resource properties and may create the child object resources. It returns
        ' Nothing if there is no owning module or no output with a matching name.
        If Me.m_SunblindOutputInfo Is Nothing Then
          Me.ReadSunblindOutputConfigurationFromFile()
        End If
        Return Me.m_SunblindOutputInfo
      End Get
      Set(ByVal value As SunblindOutputInfo)
        m_SunblindOutputInfo = value
      End Set
    End Property
    Public ReadOnly Property ProgrammerName() As StringProperty
      Get
        Return DirectCast(Properties.Item("ProgrammerName"), StringProperty)
      End Get
    End Property
    Public ReadOnly Property ModuleIdentifier() As ScalarProperty
      Get
        Return DirectCast(Properties.Item("ModuleIdentifier"), ScalarProperty)
      End Get
    End Property

    Public ReadOnly Property TranslationReverseAction() As BooleanProperty
      Get
        Return DirectCast(Properties.Item("TranslationReverseAction"), BooleanProperty)
      End Get
    End Property

    Public ReadOnly Property RotationReverseAction() As BooleanProperty
      Get
        Return DirectCast(Properties.Item("RotationReverseAction"), BooleanProperty)
      End Get
    End Property

    ''' <summary>
    ''' Neither field is serialized, so a deserialized instance starts with no cached info and
    ''' reloads it on demand. m_ManualChange guards against reacting to the property changes this
    ''' class makes itself.
    ''' </summary>
    <NonSerialized()>
    Dim m_SunblindOutputInfo As SunblindOutputInfo = Nothing
    <NonSerialized()>
    Dim m_ManualChange As Boolean = False

#End Region

    ''' <summary>
    ''' Constructor.
    ''' </summary>
    ''' <param name="index">The index.</param>
    Public Sub New(ByVal index As Integer)
      MyBase.New(index)
    End Sub

#Region "SERIALIZATION CODE"
    ''' <summary>
    ''' Constructor used when deserializing an resource managed object.
    ''' </summary>
    ''' <param name="info">Serialization information.</param>
    ''' <param name="context">Streaming context.</param>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
    End Sub
#End Region

    ''' <summary>
    ''' Initializes the properties.
    ''' </summary>
    Protected Overrides Sub InitializeProperties()
      ' ModuleNumber, OutputNumber and ModuleIdentifier are later used to locate the owning module
      ' and its output description.
      Properties.Add(New ScalarProperty(Me, "ModuleNumber", ScalarPropertyType.UnsignedInteger8Bits))
      Properties.Add(New ScalarProperty(Me, "OutputNumber", ScalarPropertyType.UnsignedInteger8Bits))

      Properties.Add(New EnumerationProperty(Of LightAndSunblindOutputType)(Me, "OutputType", 1))

      Properties.Add(New ScalarWithUnitsProperty(Me, "TranslationTime", ScalarPropertyType.UnsignedInteger32Bits))
      Properties.Add(New ScalarWithUnitsProperty(Me, "TranslationMinPosition", ScalarPropertyType.Real32Bits))
      Properties.Add(New ScalarWithUnitsProperty(Me, "TranslationMaxPosition", ScalarPropertyType.Real32Bits))
      Properties.Add(New ScalarWithUnitsProperty(Me, "TranslationDefaultAction", ScalarPropertyType.Real32Bits))
      Properties.Add(New BitFieldProperty(Me, "TranslationOptions", 8))
      Properties.Add(New ScalarWithUnitsProperty(Me, "RotationTime", ScalarPropertyType.UnsignedInteger32Bits))
      Properties.Add(New ScalarWithUnitsProperty(Me, "RotationRealMinPosition", ScalarPropertyType.Real32Bits)) 'Added in firmware 1.8
      Properties.Add(New ScalarWithUnitsProperty(Me, "RotationRealMaxPosition", ScalarPropertyType.Real32Bits)) 'Added in firmware 1.8
      Properties.Add(New ScalarWithUnitsProperty(Me, "RotationMinPosition", ScalarPropertyType.Real32Bits))     'Added in firmware 1.8
      Properties.Add(New ScalarWithUnitsProperty(Me, "RotationMaxPosition", ScalarPropertyType.Real32Bits))     'Added in firmware 1.8
      Properties.Add(New ScalarWithUnitsProperty(Me, "RotationDefaultAction", ScalarPropertyType.Real32Bits))
      Properties.Add(New BitFieldProperty(Me, "RotationOptions", 8))
      Properties.Add(New ScalarWithUnitsProperty(Me, "RotationSteps", ScalarPropertyType.Real32Bits))
      Properties.Add(New ScalarWithUnitsProperty(Me, "RotationStepDelay", ScalarPropertyType.UnsignedInteger32Bits))
      Properties.Add(New ScalarWithUnitsProperty(Me, "BootDelay", ScalarPropertyType.UnsignedInteger32Bits))
      Properties.Add(New ScalarProperty(Me, "Reserved", ScalarPropertyType.UnsignedInteger64Bits))
      Properties.Add(New StringProperty(Me, "ProgrammerName"))
      Properties.Add(New ScalarProperty(Me, "TypeId", ScalarPropertyType.UnsignedInteger8Bits))
      Properties.Add(New BooleanProperty(Me, "IsNewSunblindOutput"))
      Properties.Add(New ScalarProperty(Me, "ObjectType", ScalarPropertyType.UnsignedInteger8Bits))
      Properties.Add(New ScalarProperty(Me, "ModuleIdentifier", ScalarPropertyType.SignedInteger8Bits))

      Properties.Add(New BooleanProperty(Me, "TranslationReverseAction"))
      Properties.Add(New BooleanProperty(Me, "RotationReverseAction"))

      ' The flag is taken from the base IsNew and passed to the module manager on the first
      ' ConfigureProperties call, which then clears it so later calls pass False.
      Me.IsNewSunblindOutput.Value = MyBase.IsNew
      ' TypeId, the new-output flag, ObjectType, ProgrammerName and ModuleIdentifier serve
      ' matching and bookkeeping, so they are kept out of the binary configuration data.
      Me.TypeId.IncludeInBinaryStream = False
      Me.IsNewSunblindOutput.IncludeInBinaryStream = False
      Me.IsNewSunblindOutput.CanBeSerialized = False
      Me.ObjectType.IncludeInBinaryStream = False
      Me.ProgrammerName.IncludeInBinaryStream = False
      ' Starts at -1 until an identifier is copied in, for example by InsertIntoProject on a
      ' created module or by the module manager.
      Me.ModuleIdentifier.Value = -1
      Me.ModuleIdentifier.IncludeInBinaryStream = False
      Me.ModuleNumber.KeepDefaultOnClone = True

      ' Neither reverse-action boolean is serialized or streamed. DeserializeProperty derives them
      ' from bit 0 of the options bit fields, and OnResourcePropertyChanged writes them back.
      Me.TranslationReverseAction.CanBeSerialized = False
      Me.TranslationReverseAction.IncludeInBinaryStream = False

      Me.RotationReverseAction.CanBeSerialized = False
      Me.RotationReverseAction.IncludeInBinaryStream = False

      Save()
    End Sub


    Protected Function ShouldHandleChange(ByVal e As ResourcePropertyChangedEventArgs) As Boolean
      ' Returns False in three cases: changes this class is making itself, changes made while
      ' deserializing, and changes whose old and new values are equal. Object.Equals also treats
      ' two Nothing values as equal.
      If Me.m_ManualChange Then
        Return False
      End If

      If Me.InDeserializationProcess() Then
        'no need to handle those changes that happen as part of the deserialization process
        Return False
      End If

      If Object.Equals(e.RootEvent.OldValue, e.RootEvent.NewValue) Then
        Return False
      End If
      Return True
    End Function

    ''' <summary>
    ''' Called when a property has been modified.
    ''' </summary>
    ''' <param name="e">Events parameters.</param>
    Protected Overrides Sub OnResourcePropertyChanged(ByVal e As ResourcePropertyChangedEventArgs)
      ' Only a direct edit of a reverse-action boolean is mirrored. Setting
      ' TranslationReverseAction to True sets bit 0 of TranslationOptions to True and saves it.
      ' The guard flag stops the resulting bit-field change from being handled again.
      If Me.ShouldHandleChange(e) Then
        Try
          Me.m_ManualChange = True

          If (e.RootEvent.Property Is Me.TranslationReverseAction) = True Then
            If e.Property Is Me.TranslationReverseAction Then
              Me.TranslationOptions.Value(0).Value = CBool(Me.TranslationReverseAction.Value)
              Me.TranslationOptions.Save()
            End If
          ElseIf e.RootEvent.Property Is Me.RotationReverseAction = True Then
            If e.Property Is Me.RotationReverseAction Then
              Me.RotationOptions.Value(0).Value = CBool(Me.RotationReverseAction.Value)
              Me.RotationOptions.Save()
            End If
          End If

        Finally
          ' Clearing the flag in Finally ensures that an exception while mirroring does not leave
          ' later changes ignored.
          Me.m_ManualChange = False
        End Try
      End If

      ' The base handler runs for every change, including those this class chose not to act on.
      MyBase.OnResourcePropertyChanged(e)
    End Sub

    ''' <summary>
    ''' Sets the SunblindOutput configuration to a resource.
    ''' </summary>
    ''' <param name="sunblindOutputInfo">Configuration to set.</param>
    Public Sub ConfigureProperties(ByVal sunblindOutputInfo As SunblindOutputInfo)
      ' The info is stored first so that the getter does not trigger a reload while the manager
      ' applies properties from the description.
      Me.SunblindOutputInfo = sunblindOutputInfo
      LightAndSunblindModuleManager.ConfigureResourceProperties(Me, sunblindOutputInfo.SunblindOutputProperties, Me.IsNewSunblindOutput.Value)
      ' Reaching the children here creates them if they do not exist yet. Both then receive the
      ' ObjectType that the manager just set on this resource.
      Me.GetRotationObjectResource.ObjectType.Value = Me.ObjectType.Value
      Me.GetTranslationObjectResource.ObjectType.Value = Me.ObjectType.Value

      ' This requires ResourceManager and its Project to be set. The measurement system is applied
      ' after all values have been written from the description.
      Me.ChangeMeasurementSystem(Me.ResourceManager.Project.MeasurementSystem)
      Me.IsNewSunblindOutput.Value = False
    End Sub

    ''' <summary>
    ''' Get the configuration data.
    ''' </summary>
    ''' <returns>The configuration data.</returns>
    Public Overrides Function GetConfigurationData() As IResourceConfigurationData
      ' The configuration is re-read first so the bytes reflect the current module description.
      ' The result is this resource's base bytes, then the translation child's bytes, then the
      ' rotation child's bytes. Each part must be IBinaryResourceConfigurationData, or DirectCast
      ' throws.
      Me.ReadSunblindOutputConfigurationFromFile()
      Dim allBinaryData As New List(Of Byte)
      allBinaryData.AddRange(DirectCast(MyBase.GetConfigurationData(), IBinaryResourceConfigurationData).BinaryData)
      allBinaryData.AddRange(DirectCast(Me.GetTranslationObjectResource.GetConfigurationData(), IBinaryResourceConfigurationData).BinaryData)
      allBinaryData.AddRange(DirectCast(Me.GetRotationObjectResource.GetConfigurationData(), IBinaryResourceConfigurationData).BinaryData)

      Return New BinaryResourceConfigurationData(allBinaryData.ToArray())
    End Function

    Private Sub ReadSunblindOutputConfigurationFromFile()
      ' Only the first relation in which this resource is the target is used, and its source must
      ' be a BacnetLightAndSunblindModuleResource, or CType throws. The module identifier comes
      ' from that owning module, not from this resource's own ModuleIdentifier.
      If Me.GetRelationsAsTarget().Count <> 0 Then
        Dim module_info As LightAndSunblindModuleInfo = LightAndSunblindModuleManager.GetLightAndSunblindModule(CInt(CType(Me.GetRelationsAsTarget().Item(0).FromResource, BacnetLightAndSunblindModuleResource).ModuleIdentifier.Value))
        If Not module_info Is Nothing Then
          For Each sunblind_output As SunblindOutputInfo In module_info.SunblindOutputs
            ' Names are compared case-insensitively, and only the first match is applied. With no
            ' relation, no module info or no match, nothing is changed.
            If sunblind_output.Name.Equals(Me.ProgrammerName.Value, StringComparison.InvariantCultureIgnoreCase) Then
              'Configure resource
              ConfigureProperties(sunblind_output)
              Return
            End If
          Next
        End If
      End If
    End Sub

    Public Function GetModuleNameToDisplay() As String
      ' Gives the name of the first resource this one is a target of, or an empty string when it
      ' has no owner.
      If Me.GetRelationsAsTarget().Count > 0 Then
        Return Me.GetRelationsAsTarget.Item(0).FromResource.Name
      End If
      Return ""
    End Function

    Public Function GetRotationObjectResource() As BacnetSunblindOutputRotationObjectResource
      ' With Index -1, each call returns a new detached resource that is neither registered nor
      ' related, so changes to it are not kept.
      If Me.Index = -1 Then
        Return New BacnetSunblindOutputRotationObjectResource(-1)
      End If
      Dim rotationObjectResource As BacnetSunblindOutputRotationObjectResource
      If Me.GetRelationsAsSource(GetType(BacnetSunblindOutputRotationObjectResource)).Count = 0 Then
        Dim descriptionAttr As DescriptionAttribute = DirectCast(System.Attribute.GetCustomAttribute(Me.GetType(), GetType(DescriptionAttribute), False), DescriptionAttribute)
        ' The child is created inactive at this resource's index. For index 0 it is named
        ' "Sunblind Output 1 Rotation", using the Description attribute and a 1-based number.
        rotationObjectResource = DirectCast(Me.ResourceManager.CreateInactiveResource(GetType(BacnetSunblindOutputRotationObjectResource), Me.Index), BacnetSunblindOutputRotationObjectResource)
        rotationObjectResource.ObjectName.Value = String.Format("{0} {1} Rotation", descriptionAttr.Description, Index + 1)
        rotationObjectResource.Visible.Value = (Index >= 0)
        rotationObjectResource.Save()
        ' The SingleOwnership relation is what later calls find through GetRelationsAsSource, so
        ' the child is created only once per resource.
        Me.ResourceManager.AddRelation(Me, rotationObjectResource, ResourceRelationshipType.SingleOwnership)
      Else
        rotationObjectResource = DirectCast(Me.GetRelationsAsSource(GetType(BacnetSunblindOutputRotationObjectResource)).Item(0).ToResource, BacnetSunblindOutputRotationObjectResource)
      End If
      Return rotationObjectResource
    End Function

    Public Function GetTranslationObjectResource() As BacnetSunblindOutputTranslationObjectResource
      ' Mirrors GetRotationObjectResource, with the "Translation" suffix and its own relation
      ' type.
      If Me.Index = -1 Then
        Return New BacnetSunblindOutputTranslationObjectResource(-1)
      End If
      Dim translationObjectResource As BacnetSunblindOutputTranslationObjectResource
      If Me.GetRelationsAsSource(GetType(BacnetSunblindOutputTranslationObjectResource)).Count = 0 Then
        Dim descriptionAttr As DescriptionAttribute = DirectCast(System.Attribute.GetCustomAttribute(Me.GetType(), GetType(DescriptionAttribute), False), DescriptionAttribute)
        translationObjectResource = DirectCast(Me.ResourceManager.CreateInactiveResource(GetType(BacnetSunblindOutputTranslationObjectResource), Me.Index), BacnetSunblindOutputTranslationObjectResource)
        translationObjectResource.ObjectName.Value = String.Format("{0} {1} Translation", descriptionAttr.Description, Index + 1)
        translationObjectResource.Visible.Value = (Index >= 0)
        translationObjectResource.Save()
        Me.ResourceManager.AddRelation(Me, translationObjectResource, ResourceRelationshipType.SingleOwnership)
      Else
        translationObjectResource = DirectCast(Me.GetRelationsAsSource(GetType(BacnetSunblindOutputTranslationObjectResource)).Item(0).ToResource, BacnetSunblindOutputTranslationObjectResource)
      End If
      Return translationObjectResource
    End Function

    Public Function InsertIntoProject(placeHolderInsertHelper As CodeSnippetPlaceHolderInsertHelper, prj As Project, preferredIndex As Integer, overrideConfiguration As Boolean) As CustomProjectResourceInsertionResult _
      Implements ICustomProjectResourceInsertion.InsertIntoProject

      'retrieve the module resource owner of this output
      Dim bacnetModuleResource As BacnetLightAndSunblindModuleResource = Nothing
      ' The owning module must match on both ModuleIdentifier and Number. The first such module is
      ' used.
      For Each module_res As ResourceUsageInfo In prj.ResourceManager.GetResources(GetType(BacnetLightAndSunblindModuleResource), True)
        Dim typedModuleRes As BacnetLightAndSunblindModuleResource = DirectCast(module_res, BacnetLightAndSunblindModuleResource)
        If typedModuleRes.ModuleIdentifier.Value = Me.ModuleIdentifier.Value AndAlso
           typedModuleRes.Number.Value = Me.ModuleNumber.Value Then
          bacnetModuleResource = typedModuleRes
          Exit For
        End If
      Next

      Dim resourceExists As Boolean
      Dim insertedSunblindOutputResource As BacnetSunblindOutputResource = Nothing
      Dim insertedModuleResource As BacnetLightAndSunblindModuleResource = Nothing
      ' When no module matches, a new module is created, registered, and given this output's
      ' identifier and number before its outputs are searched.
      If bacnetModuleResource Is Nothing Then
        'create the owner module
        insertedModuleResource = DirectCast(prj.ResourceManager.CreateNextResource(GetType(BacnetLightAndSunblindModuleResource), Nothing, String.Empty, True), BacnetLightAndSunblindModuleResource)
        prj.ResourceManager.AddResourceInfo(insertedModuleResource)
        insertedModuleResource.ModuleIdentifier.Value = ModuleIdentifier.Value
        insertedModuleResource.Number.Value = Me.ModuleNumber.Value
        insertedModuleResource.Save()
        insertedSunblindOutputResource = FindSunblindOutputFromModule(insertedModuleResource)
        resourceExists = False
      Else
        insertedSunblindOutputResource = FindSunblindOutputFromModule(bacnetModuleResource)
        resourceExists = False
      End If

      ' The result may hold Nothing when the module has no output with this ProgrammerName.
      If Not insertedSunblindOutputResource Is Nothing Then
        'check if part of old snippet or created by must, if created by user only change configuration
        If overrideConfiguration OrElse placeHolderInsertHelper.IsSnippetCreatedResource(insertedSunblindOutputResource) Then
          ObjectPropertyBindingHelper.DisposeContainerIncommingBindings(insertedSunblindOutputResource, True)
          Me.CopyTo(insertedSunblindOutputResource)
          resourceExists = True
        End If
      End If

      Return New CustomProjectResourceInsertionResult(insertedSunblindOutputResource, resourceExists)
    End Function

    Private Function FindSunblindOutputFromModule(ByVal lightSunblindModule As BacnetLightAndSunblindModuleResource) As BacnetSunblindOutputResource
      ' Returns the first owned output whose ProgrammerName matches case-insensitively, or Nothing
      ' if none does.
      For Each sunblindRelation As ResourceRelationship In lightSunblindModule.GetRelationsAsSource(GetType(BacnetSunblindOutputResource))
        'per rule we cannot have two Sunblind output with the same Programmer name
        If String.Equals(DirectCast(sunblindRelation.ToResource, BacnetSunblindOutputResource).ProgrammerName.Value, Me.ProgrammerName.Value, StringComparison.InvariantCultureIgnoreCase) Then
          Return DirectCast(sunblindRelation.ToResource, BacnetSunblindOutputResource)
        End If
      Next
      Return Nothing
    End Function

    Protected Overrides Sub DeserializeProperty(ByVal prop As ObjectProperty, ByVal info As SerializationInfo)
      ' The base restores the property first, and bit 0 of the options field then sets the
      ' matching reverse-action boolean. Property-change handling is suppressed while
      ' deserializing, so this does not write back to the bit field.
      MyBase.DeserializeProperty(prop, info)
      If prop Is TranslationOptions Then
        TranslationReverseAction.Value = TranslationOptions.Value(0).Value
        TranslationReverseAction.Save()
      End If
      If prop Is RotationOptions Then
        RotationReverseAction.Value = RotationOptions.Value(0).Value
        RotationReverseAction.Save()
      End If
    End Sub

    Protected Overrides Sub OnDeserializationProcessCompleted(ByVal context As DeserializationStreamingContext)
      Try
        ' Reconfiguration is skipped when the resource is not attached to a manager, because
        ' ConfigureProperties needs ResourceManager.
        If Me.ResourceManager Is Nothing Then
          Return
        End If

        ' Unlike ReadSunblindOutputConfigurationFromFile, this uses the stored ModuleIdentifier of
        ' this resource.
        Dim module_info As LightAndSunblindModuleInfo = LightAndSunblindModuleManager.GetLightAndSunblindModule(CInt(Me.ModuleIdentifier.Value))
        If module_info Is Nothing Then
          Return
        End If
        ' SingleOrDefault throws InvalidOperationException if two outputs of the module share this
        ' name, ignoring case.
        Dim outputInfo = module_info.SunblindOutputs.SingleOrDefault(Function(info) info.Name.Equals(Me.ProgrammerName.Value, StringComparison.InvariantCultureIgnoreCase))

        If outputInfo Is Nothing Then
          Return
        End If

        ConfigureProperties(outputInfo)
        Me.Save()
      Finally
        ' The base completion handler runs on every path, including the early returns and
        ' exceptions above.
        MyBase.OnDeserializationProcessCompleted(context)
      End Try
    End Sub

    ''' <summary>
    ''' Called when the resource index has changed.
    ''' </summary>
    ''' <param name="oldIndex">old index.</param>
    ''' <param name="newIndex">new index.</param>
    Protected Overrides Sub OnIndexChanged(oldIndex As Integer, newIndex As Integer)
      ' The base updates the index first, so Me.Index already holds newIndex when the children are
      ' updated.
      MyBase.OnIndexChanged(oldIndex, newIndex)
      Me.UpdateResourceIndexes(oldIndex, newIndex)
    End Sub

    ''' <summary>
    ''' Only children that already exist are updated. Missing ones are not created here.
    ''' </summary>
    Private Sub UpdateResourceIndexes(oldIndex As Integer, newIndex As Integer)
      ' object description
      Dim descriptionAttr As DescriptionAttribute = DirectCast(System.Attribute.GetCustomAttribute(Me.GetType(), GetType(DescriptionAttribute), False), DescriptionAttribute)
      ' rotation object index update
      If Me.GetRelationsAsSource(GetType(BacnetSunblindOutputRotationObjectResource)).Count > 0 Then
        UpdateObjectName(DirectCast(Me.GetRelationsAsSource(GetType(BacnetSunblindOutputRotationObjectResource)).Item(0).ToResource, BacnetObjectResource), "Rotation", descriptionAttr.Description, oldIndex, newIndex)
      End If
      ' translation object index update
      If Me.GetRelationsAsSource(GetType(BacnetSunblindOutputTranslationObjectResource)).Count > 0 Then
        UpdateObjectName(DirectCast(Me.GetRelationsAsSource(GetType(BacnetSunblindOutputTranslationObjectResource)).Item(0).ToResource, BacnetObjectResource), "Translation", descriptionAttr.Description, oldIndex, newIndex)
      End If
    End Sub

    Private Sub UpdateObjectName(value As BacnetObjectResource, typename As String, description As String, oldindex As Integer, newindex As Integer)
      ' Only a name still equal to the generated default for the old index is changed. Moving from
      ' index 0 to 2 turns "Sunblind Output 1 Rotation" into "Sunblind Output 3 Rotation". A child
      ' with a custom name keeps both its name and its index.
      If value.ObjectName.Value.Equals(String.Format("{0} {1} {2}", description, oldindex + 1, typename)) Then
        value.ObjectName.Value = String.Format("{0} {1} {2}", description, newindex + 1, typename)
        value.Visible.Value = (Me.Index >= 0)
        value.Save()
        ' The child's index is moved to this resource's current index, keeping the two aligned as
        ' they were at creation.
        Me.ResourceManager.ChangeResourceIndex(value, Me.Index)
      End If
    End Sub

  End Class
End Namespace
