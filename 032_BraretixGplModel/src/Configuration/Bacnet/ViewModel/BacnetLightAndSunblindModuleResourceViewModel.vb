' Builds the property-grid view of a light-and-sunblind module: module type, object name, default
' address and a reportable type text. InitializeViewProperties binds these properties and
' subscribes to the model's Number.ValueChanged. Each address change then copies the new number
' into ModuleNumber on every related module input, light output and sunblind output resource. The
' subscription is removed before reinitialization and on disposal, so repeated initialization does
' not stack handlers.
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Shapes.Blocks.Bacnet
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Devices
Imports Braretix.Shared.Properties
Imports System.ComponentModel

Namespace Configuration.Bacnet.ViewModel

    <ResourceBlockInfo(GetType(BacnetLightSunblindModuleInput))>
    Public Class BacnetLightAndSunblindModuleResourceViewModel
        Inherits BacnetResourceViewModel

#Region " Fields "

        ''' <summary>
        ''' Composite format string: {0} takes the type and {1} the maximum count.
        ''' </summary>
        Private Const NoMoreResourceMessage As String = "No more resource available for the type '{0}'. Maximum is {1}."

        Private m_ManualChange As Boolean

#End Region

#Region " Properties "

        ''' <summary>
        ''' The choices come from OnGetModuleIdentifierEnumeration; the default of -1 is shown as
        ''' "None" by GetFormattedObjectType.
        ''' </summary>
        <Category("General")>
        <DisplayName("Module type")>
        <CustomEnumProvider(NameOf(OnGetModuleIdentifierEnumeration), False, True)>
        <DefaultValue(-1)>
        <AutoSaveProperty(True)>
        Public ReadOnly Property ModuleIdentifier As GenericProperty(Of Integer)
            Get
                Return Properties("ModuleIdentifier")
            End Get
        End Property

        <DisplayName("Object name")>
        <Category("General")>
        <MaxLength(32)>
        Public ReadOnly Property ObjectName As GenericProperty(Of String)
            Get
                Return Properties("ObjectName")
            End Get
        End Property

        ''' <summary>
        ''' The address is limited to 1 through 4, and each change is pushed to related resources by
        ''' OnDefaultAddressChanged.
        ''' </summary>
        <Category("General")>
        <DisplayName("Default address")>
        <Range(1, 4)>
        Public ReadOnly Property Number As GenericProperty(Of Integer)
            Get
                Return Properties("Number")
            End Get
        End Property

        ''' <summary>
        ''' The value is computed by GetFormattedObjectType rather than stored.
        ''' </summary>
        <Browsable(False)>
        <Reportable(True, 30, "Type")>
        Public ReadOnly Property ReportableType As CustomGenericProperty(Of String)
            Get
                Return Properties("ReportableType")
            End Get
        End Property

#End Region

#Region " Constructor "

        Public Sub New(ByVal value As AdvancedConfigurableResource)
            MyBase.New(value)
        End Sub

#End Region

#Region " Methods "

        ''' <summary>
        ''' ObjectName is registered with no model reference and starts from ModelResource.Name.
        ''' ModuleIdentifier and Number are bound to the model's properties.
        ''' </summary>
        Protected Overrides Sub InitializeViewProperties()
            MyBase.InitializeViewProperties()
            Dim lightSunblindModuleResource As BacnetLightAndSunblindModuleResource = DirectCast(Me.ModelResource, BacnetLightAndSunblindModuleResource)

            AddViewModelPropertyWithReference(Nothing,
                                              New GenericProperty(Of String)(Me, NameOf(ObjectName), ModelResource.Name),
                                              New CategoryAttribute("General"),
                                              New DisplayNameAttribute("Object name"),
                                              New MaxLengthAttribute(32))
            AddViewModelPropertyWithReference(lightSunblindModuleResource.ModuleIdentifier, New GenericProperty(Of Integer)(Me, NameOf(ModuleIdentifier)))
            AddViewModelPropertyWithReference(lightSunblindModuleResource.Number, New GenericProperty(Of Integer)(Me, NameOf(Number)))
            AddProperty(New CustomGenericProperty(Of String)(Me, NameOf(ReportableType), AddressOf GetFormattedObjectType))

            ' The handler is attached to the model's Number, not to the view property, so changes
            ' made anywhere on the model trigger the update.
            AddHandler DirectCast(Me.ModelResource, BacnetLightAndSunblindModuleResource).Number.ValueChanged, AddressOf OnDefaultAddressChanged
        End Sub ' InitializeViewProperties

        ''' <summary>
        ''' Removes the handler before the base reinitialization so that a later
        ''' InitializeViewProperties does not attach a second copy.
        ''' </summary>
        Protected Overrides Sub OnReinitializeViewProperties()
            RemoveHandlers()
            MyBase.OnReinitializeViewProperties()
        End Sub

        Private Sub RemoveHandlers()
            RemoveHandler DirectCast(Me.ModelResource, BacnetLightAndSunblindModuleResource).Number.ValueChanged, AddressOf OnDefaultAddressChanged
        End Sub

        ''' <summary>
        ''' The Disposed check keeps the handler removal from running twice, while base disposal is
        ''' still always called.
        ''' </summary>
        Protected Overrides Sub Dispose(disposing As Boolean)
            If Not Me.Disposed Then
                RemoveHandlers()
            End If
            MyBase.Dispose(disposing)
        End Sub


        ''' <summary>
        ''' Lists only the modules supported on this resource's device platform, each shown by name
        ''' and stored by Identifier.
        ''' </summary>
        Private Function OnGetModuleIdentifierEnumeration() As List(Of PropertyEnumMember)
            Dim enumList As New List(Of PropertyEnumMember)
            For Each lightSunblindModule As LightAndSunblindModuleInfo In LightAndSunblindModuleManager.GetSupportedLightAndSunblindModules(ModelResource.DevicePlatform)
                enumList.Add(New PropertyEnumMember(lightSunblindModule.Identifier, lightSunblindModule.Name))
            Next
            Return enumList
        End Function

        Private Sub OnDefaultAddressChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)
            UpdateResourcesMacAddress()
        End Sub

        ''' <summary>
        ''' Copies the same value into each target, for example Number 3 sets ModuleNumber to 3 on
        ''' every related input, light output and sunblind output. Each relation type is cast to its
        ''' own resource class.
        ''' </summary>
        Private Sub UpdateResourcesMacAddress()
            For Each relation In ModelResource.GetRelationsAsSource(GetType(BacnetLightAndSunblindModuleInputResource))
                DirectCast(relation.ToResource, BacnetLightAndSunblindModuleInputResource).ModuleNumber.Value = Me.Number.Value
            Next

            For Each relation In ModelResource.GetRelationsAsSource(GetType(BacnetLightOutputResource))
                DirectCast(relation.ToResource, BacnetLightOutputResource).ModuleNumber.Value = Me.Number.Value
            Next

            For Each relation In ModelResource.GetRelationsAsSource(GetType(BacnetSunblindOutputResource))
                DirectCast(relation.ToResource, BacnetSunblindOutputResource).ModuleNumber.Value = Me.Number.Value
            Next
        End Sub

        ''' <summary>
        ''' Negative identifiers give "None", for example the default -1. Matches are searched in
        ''' the full module list, not the platform-filtered one, and an identifier found nowhere
        ''' gives "Invalid".
        ''' </summary>
        Private Function GetFormattedObjectType() As String
            If ModuleIdentifier.Value < 0 Then
                Return "None"
            End If

            For Each lightSunblindModule As LightAndSunblindModuleInfo In LightAndSunblindModuleManager.LightAndSunblindModules
                If lightSunblindModule.Identifier = ModuleIdentifier.Value Then
                    Return lightSunblindModule.Name
                End If
            Next
            Return "Invalid"
        End Function

#End Region

    End Class

End Namespace
