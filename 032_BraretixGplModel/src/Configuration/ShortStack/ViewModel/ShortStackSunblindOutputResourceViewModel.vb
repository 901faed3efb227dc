' Mirrors the translation, rotation and identification settings of a sunblind output resource as
' view properties, all hidden from browsing and each fetched from the Properties collection by
' key. InitializeViewProperties registers them after the base properties and adds a computed
' ReportableType and the common network name. It then looks up the module by ModuleIdentifier in
' LightAndSunblindModuleManager, and within it the output info whose Name matches the resource's
' ProgrammerName. Only when both are found does it run ConfigureProperties, which stores the info
' and hands the output's settings to ShortStackLightAndSunblindResourceHelper, and then add the
' LonWorks properties. GetModuleNameToDisplay and GetModuleNumber read the module resource through
' the relation in which this resource is the target.
#Region " Imports "

Imports System.ComponentModel
Imports Braretix.Network.Data
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Shapes.Blocks.ShortStack
Imports Braretix.Host.Shapes.ShapeExplorer
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools
#End Region

Namespace Configuration.ShortStack.ViewModel


  ''' <summary>
  ''' this class is a custom viewmodel for the ShortStackSunblindOutputResource
  ''' </summary>
  ''' <remarks>
  ''' Visibility of the properties is controlled by the <see cref="LightAndSunblindModuleInfo.NumberOfSunblindOutputs"/>
  ''' and therefore, every property of a sunblind output is a member of the <see cref="ShortStackLightAndSunblindModuleResourceViewModel"/> object.
  ''' Therefore, the functionality to export values when exported in object mode is not to be enhanced on this resource, but to be handled on the owner of the resource (in this case the ShortStackLightAndSunblindModuleResource).
  ''' </remarks>
  <ResourceBlockInfo(GetType(ShortStackSunblindOutput))>
  Public Class ShortStackSunblindOutputResourceViewModel
    Inherits ShortStackCommonResourceUserViewModel


#Region "Fields"

    ''' <summary>
    ''' Holds the output info last given to ConfigureProperties; it stays Nothing when
    ''' InitializeViewProperties finds no matching module or output.
    ''' </summary>
    Private m_SunblindOutputInfo As SunblindOutputInfo

#End Region


#Region " Properties "


    ''' <summary>
    ''' Override of the base implementation that changes the resource according to the model resource when the common resource is set
    ''' </summary>
    ''' <value>The common resource.</value>
    ''' <returns>The common resource.</returns>
    <Category("General")>
    <DisplayName("Common network name")>
    <[ReadOnly](True)>
    <BindableProperty(False)>
    Public Overrides ReadOnly Property CommonNetworkName As GenericProperty(Of String)
      Get
        ' Returns the entry registered under "CommonNetworkName" in InitializeViewProperties.
        Return Me.Properties("CommonNetworkName")
      End Get
    End Property

    Public Overrides ReadOnly Property CommonResource As ShortStackResource
      Get
        ' Resolved from the model resource on every read, so it follows whatever GetCommonResource
        ' currently returns.
        Return CType(Me.ModelResource, ShortStackSunblindOutputResource).GetCommonResource()
      End Get
    End Property

#Region "Gets"

    ''' <summary>
    ''' Each of these getters returns the view property registered under the same key in
    ''' InitializeViewProperties.
    ''' </summary>
    <Browsable(False)>
    Public ReadOnly Property ModuleNumber As GenericProperty(Of Integer)
      Get
        Return Me.Properties("ModuleNumber")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property OutputNumber As GenericProperty(Of Integer)
      Get
        Return Me.Properties("OutputNumber")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property OutputType As GenericProperty(Of LightAndSunblindOutputType)
      Get
        Return Me.Properties("OutputType")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property TranslationTime As PropertyWithUnits(Of Single)
      Get
        Return Me.Properties("TranslationTime")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property TranslationDefaultAction As PropertyWithUnits(Of Single)
      Get
        Return Me.Properties("TranslationDefaultAction")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property RotationDefaultAction As PropertyWithUnits(Of Single)
      Get
        Return Me.Properties("RotationDefaultAction")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property TranslationReverseAction As GenericProperty(Of Boolean)
      Get
        Return Me.Properties("TranslationReverseAction")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property TranslationMinPosition As PropertyWithUnits(Of Single)
      Get
        Return Me.Properties("TranslationMinPosition")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property TranslationMaxPosition As PropertyWithUnits(Of Single)
      Get
        Return Me.Properties("TranslationMaxPosition")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property RotationTime As PropertyWithUnits(Of Single)
      Get
        Return Me.Properties("RotationTime")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property RotationMinPosition As PropertyWithUnits(Of Single)
      Get
        Return Me.Properties("RotationMinPosition")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property RotationMaxPosition As PropertyWithUnits(Of Single)
      Get
        Return Me.Properties("RotationMaxPosition")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property RotationRealMinPosition As PropertyWithUnits(Of Single)
      Get
        Return Me.Properties("RotationRealMinPosition")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property RotationRealMaxPosition As PropertyWithUnits(Of Single)
      Get
        Return Me.Properties("RotationRealMaxPosition")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property RotationReverseAction As GenericProperty(Of Boolean)
      Get
        Return Me.Properties("RotationReverseAction")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property RotationSteps As PropertyWithUnits(Of Single)
      Get
        Return Me.Properties("RotationSteps")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property RotationStepDelay As PropertyWithUnits(Of Single)
      Get
        Return Me.Properties("RotationStepDelay")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property BootDelay As PropertyWithUnits(Of Single)
      Get
        Return Me.Properties("BootDelay")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property TypeId As GenericProperty(Of Integer)
      Get
        Return Me.Properties("TypeId")
      End Get
    End Property

    ''' <summary>
    ''' Defaults to -1. InitializeViewProperties passes its value to the module manager lookup, so
    ''' it must be registered before that lookup runs.
    ''' </summary>
    <Browsable(False)>
    <DefaultValue(-1)>
    Public ReadOnly Property ModuleIdentifier As GenericProperty(Of Integer)
      Get
        Return Me.Properties("ModuleIdentifier")
      End Get
    End Property

    ''' <summary>
    ''' Holds text rather than a model value; its content is produced by GetFormattedOutputType from
    ''' the current OutputType.
    ''' </summary>
    <Browsable(False)>
    <Reportable(True, 30, "Type")>
    Public ReadOnly Property ReportableType As CustomGenericProperty(Of String)
      Get
        Return Me.Properties("ReportableType")
      End Get
    End Property

#End Region

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Takes the wider AdvancedConfigurableResource type and converts it with CType, which throws
    ''' InvalidCastException when the owner is not a ShortStackResource.
    ''' </summary>
    Public Sub New(owner As AdvancedConfigurableResource)
      MyBase.New(CType(owner, ShortStackResource))
    End Sub

#End Region

#Region "Methods"

    Protected Overrides Sub InitializeViewProperties()

      Dim resource As ShortStackSunblindOutputResource

      ' Base properties come first; then the model resource is cast once and reused for every
      ' registration below.
      MyBase.InitializeViewProperties()

      resource = CType(Me.ModelResource, ShortStackSunblindOutputResource)

      Me.AddViewModelPropertyWithReference(resource.ModuleNumber, New GenericProperty(Of Integer)(Me, "ModuleNumber"))
      Me.AddViewModelPropertyWithReference(resource.OutputNumber, New GenericProperty(Of Integer)(Me, "OutputNumber"))
      Me.AddViewModelPropertyWithReference(resource.OutputType, New GenericProperty(Of LightAndSunblindOutputType)(Me, "OutputType"))
      ' None of the properties with units here is given explicit units or frozen, unlike in the
      ' multi-sensor and input view models.
      Me.AddViewModelPropertyWithReference(resource.TranslationTime, New PropertyWithUnits(Of Single)(Me, "TranslationTime"))
      Me.AddViewModelPropertyWithReference(resource.TranslationMinPosition, New PropertyWithUnits(Of Single)(Me, "TranslationMinPosition"))
      Me.AddViewModelPropertyWithReference(resource.TranslationMaxPosition, New PropertyWithUnits(Of Single)(Me, "TranslationMaxPosition"))
      Me.AddViewModelPropertyWithReference(resource.TranslationDefaultAction, New PropertyWithUnits(Of Single)(Me, "TranslationDefaultAction"))
      Me.AddViewModelPropertyWithReference(resource.TranslationReverseAction, New GenericProperty(Of Boolean)(Me, "TranslationReverseAction"))
      Me.AddViewModelPropertyWithReference(resource.RotationTime, New PropertyWithUnits(Of Single)(Me, "RotationTime"))
      Me.AddViewModelPropertyWithReference(resource.RotationSteps, New PropertyWithUnits(Of Single)(Me, "RotationSteps"))
      Me.AddViewModelPropertyWithReference(resource.RotationStepDelay, New PropertyWithUnits(Of Single)(Me, "RotationStepDelay"))
      Me.AddViewModelPropertyWithReference(resource.RotationRealMinPosition, New PropertyWithUnits(Of Single)(Me, "RotationRealMinPosition"))
      Me.AddViewModelPropertyWithReference(resource.RotationRealMaxPosition, New PropertyWithUnits(Of Single)(Me, "RotationRealMaxPosition"))
      Me.AddViewModelPropertyWithReference(resource.RotationMinPosition, New PropertyWithUnits(Of Single)(Me, "RotationMinPosition"))
      Me.AddViewModelPropertyWithReference(resource.RotationMaxPosition, New PropertyWithUnits(Of Single)(Me, "RotationMaxPosition"))
      Me.AddViewModelPropertyWithReference(resource.RotationDefaultAction, New PropertyWithUnits(Of Single)(Me, "RotationDefaultAction"))
      Me.AddViewModelPropertyWithReference(resource.RotationReverseAction, New GenericProperty(Of Boolean)(Me, "RotationReverseAction"))
      Me.AddViewModelPropertyWithReference(resource.BootDelay, New PropertyWithUnits(Of Single)(Me, "BootDelay"))
      Me.AddViewModelPropertyWithReference(resource.ModuleIdentifier, New GenericProperty(Of Integer)(Me, "ModuleIdentifier"))
      Me.AddViewModelPropertyWithReference(resource.TypeId, New GenericProperty(Of Integer)(Me, "TypeId"))
      ' Registered with AddProperty and no model reference, since its value is supplied by the
      ' GetFormattedOutputType callback.
      Me.AddProperty(New CustomGenericProperty(Of String)(Me, "ReportableType", AddressOf GetFormattedOutputType))
      ' The initial network name is read through GetNetworkObjectName, from the same NetworkName
      ' that is passed as the reference.
      Me.AddViewModelPropertyWithReference(CType(CommonResource, ShortStackNetworkVariableStatusResource).NetworkName, New GenericProperty(Of String)(Me, "CommonNetworkName", GetNetworkObjectName()))

      ' The lookup uses the ModuleIdentifier value registered just above; if no module is found,
      ' neither ConfigureProperties nor AddLonWorksProperties runs.
      Dim m = LightAndSunblindModuleManager.GetLightAndSunblindModule(Me.ModuleIdentifier.Value)
      If Not m Is Nothing Then
        ' SingleOrDefault returns Nothing when no output name matches ProgrammerName and throws
        ' InvalidOperationException when more than one does. The comparison ignores case, so a
        ' programmer name of "Blind1" matches an output named "BLIND1".
        Dim outputInfoMatch As SunblindOutputInfo = m.SunblindOutputs.SingleOrDefault(Function(info) info.Name.Equals(resource.ProgrammerName.Value, StringComparison.InvariantCultureIgnoreCase))
        ' Without a matching output, the LonWorks properties are never added to this view model.
        If Not (outputInfoMatch Is Nothing) Then
          ConfigureProperties(outputInfoMatch)
          AddLonWorksProperties() '!!! KEPT AFTER CONFIG PROPERTIES BECAUSE IT IS NEEDED THIS WAY TO GET THE BINDABLE VALUE RIGHT
        End If
      End If
    End Sub

    ''' <summary>
    ''' Takes the first relation in which a ShortStackLightAndSunblindModuleResource is the source
    ''' and this resource the target, and returns that source's Name. It returns an empty string
    ''' when there is no such relation; the relations are fetched twice, once to count them and once
    ''' to index them.
    ''' </summary>
    Public Function GetModuleNameToDisplay() As String
      If Me.ModelResource.GetRelationsAsTarget(GetType(ShortStackLightAndSunblindModuleResource)).Count > 0 Then
        Return Me.ModelResource.GetRelationsAsTarget(GetType(ShortStackLightAndSunblindModuleResource))(0).FromResource.Name
      Else
        Return String.Empty
      End If
    End Function

    ''' <summary>
    ''' With no such relation, the function reaches End Function without a Return, so Visual Basic
    ''' yields the Integer default of 0.
    ''' </summary>
    Private Function GetModuleNumber() As Integer
      If Me.ModelResource.GetRelationsAsTarget(GetType(ShortStackLightAndSunblindModuleResource)).Count > 0 Then
        ' Adds one to the module's Index, so an Index of 0 gives 1.
        Return Me.ModelResource.GetRelationsAsTarget(GetType(ShortStackLightAndSunblindModuleResource))(0).FromResource.Index + 1
      End If
    End Function

    Private Function GetFormattedOutputType() As String
      ' Looks up the description text of the current OutputType enum member through EnumTools,
      ' using the property's ValueType as the enum type.
      Return EnumTools.GetEnumMemberDescription(Me.OutputType.ValueType, Me.OutputType.Value)
    End Function

    Public Sub ConfigureProperties(
      sunblindOutputInfo As SunblindOutputInfo
    )
      ' The info is stored before the helper applies its SunblindOutputProperties to this view
      ' model; because the method is public, it can also be called outside
      ' InitializeViewProperties.
      m_SunblindOutputInfo = sunblindOutputInfo
      ShortStackLightAndSunblindResourceHelper.ConfigureProperties(Me, sunblindOutputInfo.SunblindOutputProperties)
    End Sub

    Public Overrides Function GetNetworkObjectName() As String
      ' Reads NetworkName from the common resource cast to
      ' ShortStackNetworkVariableStatusResource; the cast throws if the common resource is of
      ' another type.
      Return CType(Me.CommonResource, ShortStackNetworkVariableStatusResource).NetworkName.Value
    End Function

#End Region

  End Class
End Namespace
