' Two view models for short-stack light-and-sunblind modules. The input view model adds only the
' base properties and the LonWorks properties. The module view model pairs the model's
' ModuleIdentifier and Number with view properties and adds a computed ReportableType. It also
' subscribes to the model's Number.ValueChanged, so that a new default address is copied into
' ModuleNumber on every related input, light output and sunblind output resource. The subscription
' is removed on reinitialization and on disposal, so each change runs the copy only once and a
' disposed view model stops reacting.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared.Properties

Namespace Configuration.ShortStack.ViewModel
    <ResourceBlockInfo(GetType(Shapes.Blocks.ShortStack.ShortStackLightSunblindModuleInput))>
    Public Class ShortStackLightAndSunblindModuleInputResourceViewModel
        Inherits ShortStackResourceViewModel

        Public Sub New(ByVal owner As ShortStackLightAndSunblindModuleInputResource)
            MyBase.New(owner)
        End Sub

        Protected Overrides Sub InitializeViewProperties()
            MyBase.InitializeViewProperties()

            AddLonWorksProperties()
        End Sub
    End Class

    <ResourceBlockInfo(GetType(Shapes.Blocks.ShortStack.ShortStackLightSunblindModuleInput))>
    Public Class ShortStackLightAndSunblindModuleResourceViewModel
        Inherits ShortStackResourceViewModel

        Private Const NoMoreResourceMessage As String = "No more resource available for the type '{0}'. Maximum is {1}."
        Private m_ManualChange As Boolean

        ''' <summary>
        ''' The provider attribute refers to OnGetModuleIdentifierEnumeration by its name as a
        ''' string, so renaming that function means changing this attribute too; the default of -1
        ''' is the value GetFormattedObjectType reports as "None".
        ''' </summary>
        <Category("General")>
        <DisplayName("Module type")>
        <CustomEnumProvider("OnGetModuleIdentifierEnumeration", False, True)>
        <DefaultValue(-1)>
        <AutoSaveProperty(True)>
        Public ReadOnly Property ModuleIdentifier As GenericProperty(Of Integer)
            Get
                ' Looks up the entry that InitializeViewProperties registers under the same key,
                ' so the key text here and there must stay identical.
                Return CType(Properties("ModuleIdentifier"), GenericProperty(Of Integer))
            End Get
        End Property

        ''' <summary>
        ''' The 1 to 4 value entered here is what UpdateResourcesMacAddress copies into the
        ''' ModuleNumber of each linked child resource.
        ''' </summary>
        <Category("General")>
        <DisplayName("Default address")>
        <Range(1.0, 4.0)>
        Public ReadOnly Property Number As GenericProperty(Of Integer)
            Get
                Return CType(Properties("Number"), GenericProperty(Of Integer))
            End Get
        End Property

        ''' <summary>
        ''' Hidden from the property grid but reported in the "Type" column; its text is computed on
        ''' each read by GetFormattedObjectType.
        ''' </summary>
        <Browsable(False)>
        <Reportable(True, 30, "Type")>
        Public ReadOnly Property ReportableType As CustomGenericProperty(Of String)
            Get
                Return CType(Properties("ReportableType"), CustomGenericProperty(Of String))
            End Get
        End Property

        Public Sub New(ByVal value As AdvancedConfigurableResource)
            ' The constructor accepts any AdvancedConfigurableResource, but the cast throws
            ' InvalidCastException for one that is not a ShortStackResource.
            MyBase.New(CType(value, ShortStackResource))
        End Sub

        Protected Overrides Sub InitializeViewProperties()
            MyBase.InitializeViewProperties()

            ' The rest of initialization assumes ModelResource is a module resource; any other
            ' model type makes this cast throw.
            Dim model = CType(ModelResource, ShortStackLightAndSunblindModuleResource)
            ' Each model property is paired with a view property of the same name, which the
            ' getters above read back from Properties.
            AddViewModelPropertyWithReference(model.ModuleIdentifier, New GenericProperty(Of Integer)(Me, "ModuleIdentifier"))
            AddViewModelPropertyWithReference(model.Number, New GenericProperty(Of Integer)(Me, "Number"))

            AddProperty(New CustomGenericProperty(Of String)(Me, "ReportableType", AddressOf GetFormattedObjectType))

            ' Add a handler to reconfigure child resource's mac address when default address change
            AddHandler model.Number.ValueChanged, AddressOf OnDefaultAddressChanged

            AddLonWorksProperties()
        End Sub

        Protected Overrides Sub OnReinitializeViewProperties()
            ' The handler is detached before the base reinitialization, since
            ' InitializeViewProperties attaches it again whenever it runs and two subscriptions
            ' would run the copy twice per change.
            RemoveHandlers()

            MyBase.OnReinitializeViewProperties()
        End Sub

        Private Sub RemoveHandlers()
            Dim model = CType(ModelResource, ShortStackLightAndSunblindModuleResource)

            RemoveHandler model.Number.ValueChanged, AddressOf OnDefaultAddressChanged
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            ' Handlers are detached only on explicit disposal, when the model resource can still
            ' be reached.
            If disposing Then
                RemoveHandlers()
            End If

            MyBase.Dispose(disposing)
        End Sub

        ''' <summary>
        ''' Builds the choices for the module type list, limited to the modules the manager reports
        ''' as supported on this resource's DevicePlatform, each entry pairing Identifier with Name.
        ''' </summary>
        Private Function OnGetModuleIdentifierEnumeration() As List(Of PropertyEnumMember)
            Dim enumeration As List(Of PropertyEnumMember) = New List(Of PropertyEnumMember)
            For Each moduleInfo In LightAndSunblindModuleManager.GetSupportedLightAndSunblindModules(ModelResource.DevicePlatform)
                enumeration.Add(New PropertyEnumMember(moduleInfo.Identifier, moduleInfo.Name))
            Next

            Return enumeration
        End Function

        Private Sub OnDefaultAddressChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)
            ' The event arguments are ignored; the copy reads the current value through the Number
            ' view property.
            UpdateResourcesMacAddress()
        End Sub

        ''' <summary>
        ''' Walks the relations in which this module is the source, once for each of the three child
        ''' types. For example, with Number set to 3, every linked input, light output and sunblind
        ''' output gets ModuleNumber 3.
        ''' </summary>
        Private Sub UpdateResourcesMacAddress()
            For Each relation In ModelResource.GetRelationsAsSource(GetType(ShortStackLightAndSunblindModuleInputResource))
                CType(relation.ToResource, ShortStackLightAndSunblindModuleInputResource).ModuleNumber.Value = Number.Value
            Next
            For Each relation In ModelResource.GetRelationsAsSource(GetType(ShortStackLightOutputResource))
                CType(relation.ToResource, ShortStackLightOutputResource).ModuleNumber.Value = Number.Value
            Next
            For Each relation In ModelResource.GetRelationsAsSource(GetType(ShortStackSunblindOutputResource))
                CType(relation.ToResource, ShortStackSunblindOutputResource).ModuleNumber.Value = Number.Value
            Next
        End Sub

        ''' <summary>
        ''' A negative identifier, such as the default -1, gives "None". A matching module gives its
        ''' name, and an identifier with no match gives "Invalid". The search covers all modules,
        ''' not only the platform-filtered list, so a module unsupported on the current platform
        ''' still shows its name.
        ''' </summary>
        Private Function GetFormattedObjectType() As String
            If ModuleIdentifier.Value < 0 Then
                Return "None"
            End If

            For Each supportedModule In LightAndSunblindModuleManager.LightAndSunblindModules
                If supportedModule.Identifier = ModuleIdentifier.Value Then
                    Return supportedModule.Name
                End If
            Next

            Return "Invalid"
        End Function
    End Class
End Namespace
