' View model for one light output of a short-stack light-and-sunblind module. It pairs the model's
' output settings with view properties that start hidden, and shows the shared common resource's
' network name read-only. During initialization it finds the module descriptor by ModuleIdentifier
' and, in it, the light output whose name matches ProgrammerName. That output's property
' descriptors go to the helper, which decides which properties become visible and sets their
' units, ranges and defaults. ModuleNumber is the value the module view model overwrites when its
' default address changes.
Imports System.ComponentModel
Imports Braretix.Gpl.Information.Resources.ShortStack.Properties
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Network.Data
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Resources
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Tools

Namespace Configuration.ShortStack.ViewModel
    <ResourceBlockInfo(GetType(Shapes.Blocks.ShortStack.ShortStackLightOutput))>
    Public Class ShortStackLightOutputResourceViewModel
        Inherits ShortStackCommonResourceUserViewModel

        ''' <summary>
        ''' Holds the descriptor last passed to ConfigureProperties.
        ''' </summary>
        Private m_LightOutputInfo As LightOutputInfo

        ''' <summary>
        ''' Read-only and not bindable here; it is filled from the common resource's NetworkName
        ''' during initialization.
        ''' </summary>
        <Category("General")>
        <DisplayName("Common network name")>
        <[ReadOnly](True)>
        <BindableProperty(False)>
        Public Overrides ReadOnly Property CommonNetworkName As GenericProperty(Of String)
            Get
                Return CType(Properties("CommonNetworkName"), GenericProperty(Of String))
            End Get
        End Property

        Public Overrides ReadOnly Property CommonResource As ShortStackResource
            Get
                ' Resolved from the model on each read, so it follows the model if the common
                ' resource changes.
                Return CType(ModelResource, ShortStackLightOutputResource).GetCommonResource()
            End Get
        End Property

        ''' <summary>
        ''' Like the other hidden properties below, it becomes visible only if a descriptor marked
        ''' Visible names it, because the helper then adds BrowsableAttribute(True).
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property ModuleNumber As GenericProperty(Of Integer)
            Get
                Return CType(Properties("ModuleNumber"), GenericProperty(Of Integer))
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property OutputNumber As GenericProperty(Of Integer)
            Get
                Return CType(Properties("OutputNumber"), GenericProperty(Of Integer))
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property OutputType As GenericProperty(Of LightAndSunblindOutputType)
            Get
                Return CType(Properties("OutputType"), GenericProperty(Of LightAndSunblindOutputType))
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property FadeTime As PropertyWithUnits(Of Single)
            Get
                Return CType(Properties("FadeTime"), PropertyWithUnits(Of Single))
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property DimmingManagement As GenericProperty(Of Integer)
            Get
                Return CType(Properties("DimmingManagement"), GenericProperty(Of Integer))
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property DefaultAction As PropertyWithUnits(Of Single)
            Get
                Return CType(Properties("DefaultAction"), PropertyWithUnits(Of Single))
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property ReverseAction As GenericProperty(Of Boolean)
            Get
                Return CType(Properties("ReverseAction"), GenericProperty(Of Boolean))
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
        ''' The default -1 is cast with CInt when the module descriptor is looked up during
        ''' initialization.
        ''' </summary>
        <Browsable(False)>
        <DefaultValue(-1)>
        Public ReadOnly Property ModuleIdentifier As GenericProperty(Of Integer)
            Get
                Return CType(Properties("ModuleIdentifier"), GenericProperty(Of Integer))
            End Get
        End Property

        <Browsable(False)>
        <Category("LonWorks Properties")>
        <DisplayName("COV increment")>
        <DefaultValue(1)>
        Public ReadOnly Property CovIncrement As PropertyWithUnits(Of Single)
            Get
                Return CType(Properties("CovIncrement"), PropertyWithUnits(Of Single))
            End Get
        End Property

        <Browsable(False)>
        <Reportable(True, 30, "Type")>
        Public ReadOnly Property ReportableType As CustomGenericProperty(Of String)
            Get
                Return CType(Properties("ReportableType"), CustomGenericProperty(Of String))
            End Get
        End Property

        Public Sub New(ByVal owner As AdvancedConfigurableResource)
            ' Throws InvalidCastException if the owner is not a ShortStackResource.
            MyBase.New(CType(owner, ShortStackResource))
        End Sub

        Protected Overrides Sub InitializeViewProperties()
            MyBase.InitializeViewProperties()

            Dim model = CType(ModelResource, ShortStackLightOutputResource)
            AddViewModelPropertyWithReference(model.ModuleNumber, New GenericProperty(Of Integer)(Me, "ModuleNumber"))
            AddViewModelPropertyWithReference(model.OutputNumber, New GenericProperty(Of Integer)(Me, "OutputNumber"))
            AddViewModelPropertyWithReference(model.OutputType, New GenericProperty(Of LightAndSunblindOutputType)(Me, "OutputType"))
            AddViewModelPropertyWithReference(model.DimmingManagement, New GenericProperty(Of Integer)(Me, "DimmingManagement"))
            AddViewModelPropertyWithReference(model.FadeTime, New PropertyWithUnits(Of Single)(Me, "FadeTime"))
            AddViewModelPropertyWithReference(model.DefaultAction, New PropertyWithUnits(Of Single)(Me, "DefaultAction"))
            AddViewModelPropertyWithReference(model.ReverseAction, New GenericProperty(Of Boolean)(Me, "ReverseAction"))
            AddViewModelPropertyWithReference(model.ProgrammerName, New GenericProperty(Of String)(Me, "ProgrammerName"))
            AddViewModelPropertyWithReference(model.TypeId, New GenericProperty(Of Integer)(Me, "TypeId"))
            AddViewModelPropertyWithReference(model.ModuleIdentifier, New GenericProperty(Of Integer)(Me, "ModuleIdentifier"))
            AddProperty(New CustomGenericProperty(Of String)(Me, "ReportableType", AddressOf GetFormattedOutputType))

            ' The common resource must be a ShortStackNetworkVariableStatusResource, or this cast
            ' throws; its NetworkName is paired with CommonNetworkName.
            AddViewModelPropertyWithReference(CType(Me.CommonResource, ShortStackNetworkVariableStatusResource).NetworkName, New GenericProperty(Of String)(Me, "CommonNetworkName", Me.GetNetworkObjectName()))

            ' If no module matches the identifier, no descriptors are applied and every property
            ' keeps its declared attributes.
            Dim moduleInfo = LightAndSunblindModuleManager.GetLightAndSunblindModule(CInt(model.ModuleIdentifier.Value))
            If moduleInfo IsNot Nothing Then
                ' SingleOrDefault returns Nothing when no output name matches ProgrammerName
                ' case-insensitively, and throws InvalidOperationException if two outputs of the
                ' module match.
                Dim lightOutput = moduleInfo.LightOutputs.SingleOrDefault(Function(info)
                                                                              Return info.Name.Equals(ProgrammerName.Value, StringComparison.InvariantCultureIgnoreCase)
                                                                          End Function)
                If lightOutput IsNot Nothing Then
                    ConfigureProperties(lightOutput)
                End If
            End If

            ' LonWorks properties are added after the descriptors have been applied.
            AddLonWorksProperties()
        End Sub

        Public Function GetModuleNameToDisplay() As String
            ' Gives the name of the first module that has this output as a relation target, or an
            ' empty string when the output is not linked to any module.
            If ModelResource.GetRelationsAsTarget(GetType(ShortStackLightAndSunblindModuleResource)).Count > 0 Then
                Return CStr(ModelResource.GetRelationsAsTarget(GetType(ShortStackLightAndSunblindModuleResource))(0).FromResource.Name)
            End If

            Return String.Empty
        End Function

        Private Function GetModuleNumber() As Integer
            Dim relations = ModelResource.GetRelationsAsTarget(GetType(ShortStackLightAndSunblindModuleResource))
            If relations.Count > 0 Then
                ' A linked module with Index 0 gives 1; with no relation the function ends without
                ' a Return and yields the Integer default 0.
                Return relations(0).FromResource.Index + 1
            End If
        End Function

        Private Function GetFormattedOutputType() As String
            ' Shows the description text of the current OutputType member rather than its raw
            ' name.
            Return EnumTools.GetEnumMemberDescription(OutputType.ValueType, OutputType.Value)
        End Function

        Public Sub ConfigureProperties(ByVal lightOutputInfo As LightOutputInfo)
            m_LightOutputInfo = lightOutputInfo

            ' Descriptors are applied first so that units are in place before the measurement
            ' system switch below converts their display.
            ShortStackLightAndSunblindResourceHelper.ConfigureProperties(Me, lightOutputInfo.LightOutputProperties)

            ChangeMeasurementSystem(ViewModelManager.Project.MeasurementSystem)
        End Sub

        Public Overrides Function GetNetworkObjectName() As String
            ' Reads the NetworkName from the same common resource that backs CommonNetworkName, so
            ' the two stay equal.
            Return CType(CommonResource, ShortStackNetworkVariableStatusResource).NetworkName.Value
        End Function

    End Class
End Namespace
