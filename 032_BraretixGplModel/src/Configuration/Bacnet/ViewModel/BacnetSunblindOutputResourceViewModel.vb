' Presents a BACnet sunblind output of a light and sunblind module as a property set; every entry
' except the object name is hidden from the property grid. InitializeViewProperties binds each
' translation, rotation, timing and identification field of the BacnetSunblindOutputResource model
' to a view entry of the same name. It then uses the module identifier and programmer name to find
' the matching output description in LightAndSunblindModuleManager and passes it to
' ConfigureProperties. The typed getters only look up and cast entries by name, so they work only
' after InitializeViewProperties has registered them. Helper functions derive the owning module's
' name and one-based number from the resource's incoming relation.
Imports System.ComponentModel
Imports Braretix.Automation.ViewModel
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks.Bacnet
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools

Namespace Configuration.Bacnet.ViewModel

  <ResourceBlockInfo(GetType(BacnetSunblindOutput))>
  Public Class BacnetSunblindOutputResourceViewModel
    Inherits BacnetResourceViewModel

    ''' <summary>
    ''' Unlike the other entries, this one is not bound to a model field; it starts from the model
    ''' resource's name.
    ''' </summary>
    <Category("General"), DisplayName("Object name"), MaxLength(32)>
    Public ReadOnly Property ObjectName() As GenericProperty(Of String)
      Get
        Return CType(Properties("ObjectName"), GenericProperty(Of String))
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property ModuleNumber() As GenericProperty(Of Integer)
      Get
        Return CType(Properties("ModuleNumber"), GenericProperty(Of Integer))
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property OutputNumber() As GenericProperty(Of Integer)
      Get
        Return CType(Properties("OutputNumber"), GenericProperty(Of Integer))
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property OutputType() As GenericProperty(Of LightAndSunblindOutputType)
      Get
        Return CType(Properties("OutputType"), GenericProperty(Of LightAndSunblindOutputType))
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property TranslationTime As PropertyWithUnits(Of Single)
      Get
        Return CType(Properties("TranslationTime"), PropertyWithUnits(Of Single))
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property TranslationDefaultAction As PropertyWithUnits(Of Single)
      Get
        Return CType(Properties("TranslationDefaultAction"), PropertyWithUnits(Of Single))
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property RotationDefaultAction As PropertyWithUnits(Of Single)
      Get
        Return CType(Properties("RotationDefaultAction"), PropertyWithUnits(Of Single))
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property TranslationReverseAction As GenericProperty(Of Boolean)
      Get
        Return CType(Properties("TranslationReverseAction"), GenericProperty(Of Boolean))
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property TranslationMinPosition As PropertyWithUnits(Of Single)
      Get
        Return CType(Properties("TranslationMinPosition"), PropertyWithUnits(Of Single))
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property TranslationMaxPosition As PropertyWithUnits(Of Single)
      Get
        Return CType(Properties("TranslationMaxPosition"), PropertyWithUnits(Of Single))
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property RotationTime As PropertyWithUnits(Of Single)
      Get
        Return CType(Properties("RotationTime"), PropertyWithUnits(Of Single))
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property RotationMinPosition As PropertyWithUnits(Of Single)
      Get
        Return CType(Properties("RotationMinPosition"), PropertyWithUnits(Of Single))
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property RotationMaxPosition As PropertyWithUnits(Of Single)
      Get
        Return CType(Properties("RotationMaxPosition"), PropertyWithUnits(Of Single))
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property RotationRealMinPosition As PropertyWithUnits(Of Single)
      Get
        Return CType(Properties("RotationRealMinPosition"), PropertyWithUnits(Of Single))
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property RotationRealMaxPosition As PropertyWithUnits(Of Single)
      Get
        Return CType(Properties("RotationRealMaxPosition"), PropertyWithUnits(Of Single))
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property RotationReverseAction As GenericProperty(Of Boolean)
      Get
        Return CType(Properties("RotationReverseAction"), GenericProperty(Of Boolean))
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property RotationSteps As PropertyWithUnits(Of Single)
      Get
        Return CType(Properties("RotationSteps"), PropertyWithUnits(Of Single))
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property RotationStepDelay As PropertyWithUnits(Of Single)
      Get
        Return CType(Properties("RotationStepDelay"), PropertyWithUnits(Of Single))
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property BootDelay As PropertyWithUnits(Of Single)
      Get
        Return CType(Properties("BootDelay"), PropertyWithUnits(Of Single))
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property TypeId As GenericProperty(Of Integer)
      Get
        Return CType(Properties("TypeId"), GenericProperty(Of Integer))
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property ProgrammerName As GenericProperty(Of String)
      Get
        Return CType(Properties("ProgrammerName"), GenericProperty(Of String))
      End Get
    End Property

    ''' <summary>
    ''' Carries a default of -1. InitializeViewProperties passes this value to
    ''' LightAndSunblindModuleManager to look up the module.
    ''' </summary>
    <Browsable(False), DefaultValue(-1)>
    Public ReadOnly Property ModuleIdentifier As GenericProperty(Of Integer)
      Get
        Return CType(Properties("ModuleIdentifier"), GenericProperty(Of Integer))
      End Get
    End Property

    <Browsable(False), Reportable(True, "Type")>
    Private ReadOnly Property ReportableType As CustomGenericProperty(Of String)
      Get
        Return CType(Properties("ReportableType"), CustomGenericProperty(Of String))
      End Get
    End Property

    <Browsable(False), Category("BACnet Properties"), DisplayName("Default value"), Reportable(True, 25, "Default Value"), DisplayValueProvider("GetFormattedDefaultValue"), DefaultValue(0)>
    Public ReadOnly Property DefaultValue As PropertyWithUnits(Of Single)
      Get
        Return CType(Properties("DefaultValue"), PropertyWithUnits(Of Single))
      End Get
    End Property

    ''' <summary>
    ''' The owner reaches the base class unchanged; the model is cast to
    ''' BacnetSunblindOutputResource later, in InitializeViewProperties.
    ''' </summary>
    Public Sub New(owner As AdvancedConfigurableResource)
      MyBase.New(owner)
    End Sub

    Protected Overrides Sub InitializeViewProperties()
      MyBase.InitializeViewProperties()

      ' CType raises InvalidCastException if ModelResource is not a sunblind output resource, and
      ' it does so before any entry is registered.
      Dim castedModel As BacnetSunblindOutputResource = CType(ModelResource, BacnetSunblindOutputResource)

      ' Passes Nothing as the model reference, so the name has no model field behind it. The entry
      ' is seeded from ModelResource.Name, and its grid attributes are supplied here as well as on
      ' the ObjectName declaration.
      AddViewModelPropertyWithReference(Nothing, New GenericProperty(Of String)(Me, NameOf(ObjectName), ModelResource.Name), New CategoryAttribute("General"), New DisplayNameAttribute("Object name"), New MaxLengthAttribute(32))
      AddViewModelPropertyWithReference(castedModel.ModuleNumber, New GenericProperty(Of Integer)(Me, "ModuleNumber"))
      AddViewModelPropertyWithReference(castedModel.OutputNumber, New GenericProperty(Of Integer)(Me, "OutputNumber"))
      AddViewModelPropertyWithReference(castedModel.OutputType, New GenericProperty(Of LightAndSunblindOutputType)(Me, "OutputType"))

      ' From here on each key comes from NameOf of its getter, so renaming a getter keeps its
      ' Properties key in step. The string keys above must be kept in step by hand.
      AddViewModelPropertyWithReference(castedModel.TranslationTime, New PropertyWithUnits(Of Single)(Me, NameOf(TranslationTime)))
      AddViewModelPropertyWithReference(castedModel.TranslationMinPosition, New PropertyWithUnits(Of Single)(Me, NameOf(TranslationMinPosition)))
      AddViewModelPropertyWithReference(castedModel.TranslationMaxPosition, New PropertyWithUnits(Of Single)(Me, NameOf(TranslationMaxPosition)))
      AddViewModelPropertyWithReference(castedModel.TranslationDefaultAction, New PropertyWithUnits(Of Single)(Me, NameOf(TranslationDefaultAction)))
      AddViewModelPropertyWithReference(castedModel.TranslationReverseAction, New GenericProperty(Of Boolean)(Me, NameOf(TranslationReverseAction)))

      AddViewModelPropertyWithReference(castedModel.RotationTime, New PropertyWithUnits(Of Single)(Me, NameOf(RotationTime)))
      AddViewModelPropertyWithReference(castedModel.RotationSteps, New PropertyWithUnits(Of Single)(Me, NameOf(RotationSteps)))
      AddViewModelPropertyWithReference(castedModel.RotationStepDelay, New PropertyWithUnits(Of Single)(Me, NameOf(RotationStepDelay)))

      AddViewModelPropertyWithReference(castedModel.RotationRealMinPosition, New PropertyWithUnits(Of Single)(Me, NameOf(RotationRealMinPosition)))
      AddViewModelPropertyWithReference(castedModel.RotationRealMaxPosition, New PropertyWithUnits(Of Single)(Me, NameOf(RotationRealMaxPosition)))

      AddViewModelPropertyWithReference(castedModel.RotationMinPosition, New PropertyWithUnits(Of Single)(Me, NameOf(RotationMinPosition)))
      AddViewModelPropertyWithReference(castedModel.RotationMaxPosition, New PropertyWithUnits(Of Single)(Me, NameOf(RotationMaxPosition)))
      AddViewModelPropertyWithReference(castedModel.RotationDefaultAction, New PropertyWithUnits(Of Single)(Me, NameOf(RotationDefaultAction)))
      AddViewModelPropertyWithReference(castedModel.RotationReverseAction, New GenericProperty(Of Boolean)(Me, NameOf(RotationReverseAction)))
      AddViewModelPropertyWithReference(castedModel.BootDelay, New PropertyWithUnits(Of Single)(Me, NameOf(BootDelay)))
      AddViewModelPropertyWithReference(castedModel.ModuleIdentifier, New GenericProperty(Of Integer)(Me, NameOf(ModuleIdentifier)))
      AddViewModelPropertyWithReference(castedModel.TypeId, New GenericProperty(Of Integer)(Me, NameOf(TypeId)))
      AddViewModelPropertyWithReference(castedModel.ProgrammerName, New GenericProperty(Of String)(Me, NameOf(ProgrammerName)))

      ' Runs after every registration because it reads ModuleIdentifier and ProgrammerName through
      ' Properties. If no module is found, or no output name matches, ConfigureProperties is not
      ' called and m_SunblindOutputInfo stays unset.
      Dim [module] = LightAndSunblindModuleManager.GetLightAndSunblindModule(Me.ModuleIdentifier.Value)
      If [module] IsNot Nothing Then
        ' Compares output names to ProgrammerName ignoring case under the invariant culture.
        ' SingleOrDefault yields Nothing when nothing matches and throws InvalidOperationException
        ' when two or more outputs match.
        Dim sunblindOutputInfo = [module].SunblindOutputs.SingleOrDefault(Function(info) info.Name.Equals(Me.ProgrammerName.Value, StringComparison.InvariantCultureIgnoreCase))
        If (sunblindOutputInfo IsNot Nothing) Then
          ConfigureProperties(sunblindOutputInfo)
        End If
      End If

    End Sub

    ''' <summary>
    ''' Takes the first relation in which a BacnetLightAndSunblindModuleResource points at this
    ''' resource and returns that module's name, or an empty string when there is no such relation.
    ''' The relation list is fetched twice: once for the count and once for the element.
    ''' </summary>
    Public Function GetModuleNameToDisplay() As String
      If Me.ModelResource.GetRelationsAsTarget(GetType(BacnetLightAndSunblindModuleResource)).Count > 0 Then
        Return Me.ModelResource.GetRelationsAsTarget(GetType(BacnetLightAndSunblindModuleResource))(0).FromResource.Name
      Else
        Return String.Empty
      End If
    End Function

    ''' <summary>
    ''' Result is one-based: a module at Index 0 gives 1 and Index 3 gives 4. With no module
    ''' relation no Return runs, so the function yields Integer's default, 0.
    ''' </summary>
    Private Function GetModuleNumber() As Integer
      If Me.ModelResource.GetRelationsAsTarget(GetType(BacnetLightAndSunblindModuleResource)).Count > 0 Then
        Return Me.ModelResource.GetRelationsAsTarget(GetType(BacnetLightAndSunblindModuleResource))(0).FromResource.Index + 1
      End If
    End Function

    ''' <summary>
    ''' Turns the current OutputType value into its enum member description through EnumTools, using
    ''' the property's declared value type.
    ''' </summary>
    Private Function GetFormattedOutputType() As String
      Return EnumTools.GetEnumMemberDescription(OutputType.ValueType, OutputType.Value)
    End Function

    ''' <summary>
    ''' Holds the output description last passed to ConfigureProperties; it stays Nothing when
    ''' InitializeViewProperties finds no matching module or output.
    ''' </summary>
    Private m_SunblindOutputInfo As SunblindOutputInfo

    ''' <summary>
    ''' Public, so callers can also apply an output description after construction. Each call
    ''' replaces the stored info and passes the new output's SunblindOutputProperties to
    ''' BacnetLightAndSunblindResourceHelper together with this view model.
    ''' </summary>
    Public Sub ConfigureProperties(sunblindOutputInfo As SunblindOutputInfo)

      m_SunblindOutputInfo = sunblindOutputInfo
      BacnetLightAndSunblindResourceHelper.ConfigureProperties(Me, sunblindOutputInfo.SunblindOutputProperties)

    End Sub

  End Class


End Namespace
