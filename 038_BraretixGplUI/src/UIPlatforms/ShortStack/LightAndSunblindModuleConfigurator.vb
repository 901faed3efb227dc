' Builds an editor panel for a light-and-sunblind module resource, with one editor for each
' visible property of the chosen module. On load it fills the epeModules selector from
' LightAndSunblindModuleManager and subscribes to the resource's ModuleIdentifier changes. Each
' change rebuilds the panel: it suspends layout, removes every control except the selector, adds
' the new editors by property type, binds the panel to Resource and resumes layout. Dispose
' removes the subscription that Load added.
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common

Namespace UIPlatforms.ShortStack
Public Class LightAndSunblindModuleConfigurator

#Region "Properties"

    ''' <summary>
    ''' The resource being edited. It must be assigned before the control loads, because Load
    ''' subscribes to its ModuleIdentifier.
    ''' </summary>
    Public Property Resource() As ShortStackLightAndSunblindModuleResource

    Public Property ConfiguratorManager() As ShortStackResourceConfigurationManager

#End Region '"Properties"

#Region "Event Handlers"

    Private Sub LightAndSunblindModuleConfigurator_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Choosing another module in the selector changes ModuleIdentifier, so this handler
        ' rebuilds the editors for the new module.
        AddHandler Resource.ModuleIdentifier.ValueChanged, AddressOf OnModuleIdentifierChanged

        ' Load the list of modules
        LoadLightAndBlindModules()

        ' Create the controls for the currently selected module
        DisplayInterfaceForModuleIdentifier()
    End Sub

    Private Sub LightAndSunblindModuleConfigurator_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' Undoes the subscription made in Load, so the resource no longer calls into this control
        ' once it is disposed.
        RemoveHandler Resource.ModuleIdentifier.ValueChanged, AddressOf OnModuleIdentifierChanged
    End Sub

    Private Sub OnModuleIdentifierChanged(ByVal sender As Object, ByVal e As Braretix.Shared.Properties.PropertyValueChangedEventArgs)
        DisplayInterfaceForModuleIdentifier()
    End Sub

#End Region '"Event Handlers"

#Region "Private Methods"

    Private Sub LoadLightAndBlindModules()
        ' Load the list of available lightAndBlind modules
        For Each LightAndSunblindModuleFromManager As LightAndSunblindModuleInfo In LightAndSunblindModuleManager.LightAndSunblindModules
            ' Modules with identifier -1 are kept out of the selector. This matches
            ' DisplayInterfaceForModuleIdentifier, which only builds editors for identifiers of
            ' zero or more.
            If LightAndSunblindModuleFromManager.Identifier <> -1 Then
                epeModules.CustomEnumItems.Add(New Braretix.Network.Win.CustomEnumItem(LightAndSunblindModuleFromManager.Identifier, LightAndSunblindModuleFromManager.Name, LightAndSunblindModuleFromManager.Name))
            End If
        Next
    End Sub

    ' Displays the interface depending on the currently selected module
    Private Sub DisplayInterfaceForModuleIdentifier()
        ' Layout stays suspended while controls are removed and added, and is resumed at the end
        ' of this method.
        Braretix.Win.Controls.LayoutLogic.SuspendLayout(Me)

        ' The panel is cleared even when the identifier is negative, so that case leaves only the
        ' selector.
        ClearInterface()

        ' Are we using a known module?
        If (Resource.ModuleIdentifier.Value >= 0) Then

            ' The lookup can return Nothing for an unknown identifier. Then no editors are added,
            ' but the panel is still bound below.
            Dim LightAndSunblindModule As LightAndSunblindModuleInfo = LightAndSunblindModuleManager.GetLightAndSunblindModule(CInt(Resource.ModuleIdentifier.Value))

            If (LightAndSunblindModule IsNot Nothing) Then
                For Each lightAndSunblindProperty As LightAndSunblindPropertyInfo In LightAndSunblindModule.LightAndSunblindModuleProperties
                    ' Properties with Visible set to False get no editor.
                    If (lightAndSunblindProperty.Visible) Then
                        DisplayLightAndSunblindModuleProperty(lightAndSunblindProperty)
                    End If
                Next

            End If

            ' The binding is set on every rebuild with a non-negative identifier, after the
            ' editors have been added.
            oflpLightAndSunblindModule.ObjectToBind = Resource

        End If

        Braretix.Win.Controls.LayoutLogic.ResumeLayout(Me)

    End Sub

    Private Sub ClearInterface()

        ' Since we might be deleting or adding controls to the flow layout, we need to clean
        ' up our list of controls to delete
        Dim controlsToDelete As New List(Of Control)
        ' Controls are collected first and removed in a second loop, because removing them here
        ' would change the collection being enumerated.
        For Each c As Control In oflpLightAndSunblindModule.Controls
            ' The selector is kept, since it is the control that drives these rebuilds.
            If c.Name <> "epeModules" Then
                controlsToDelete.Add(c)
            End If
        Next

        For Each c As Control In controlsToDelete
            oflpLightAndSunblindModule.Controls.Remove(c)
            ' Removing a control from the panel does not dispose it, so it is disposed here.
            c.Dispose()
        Next

    End Sub

    Private Sub DisplayLightAndSunblindModuleProperty(prop As LightAndSunblindPropertyInfo)

        ' Only numeric editors receive the project's measurement system. A property type outside
        ' these four cases gets no editor.
        Select Case (prop.Type)
            Case LightAndSunblindPropertyType.Numeric

                'Add numeric unit property editor
                Braretix.Gpl.UI.UIPlatforms.Common.ResourceConfiguratorManager.CreateNumericPropertyEditor(prop, oflpLightAndSunblindModule, Resource.ResourceManager.Project.MeasurementSystem)
            Case LightAndSunblindPropertyType.Text

                'Add text property editor
                Braretix.Gpl.UI.UIPlatforms.Common.ResourceConfiguratorManager.CreateTextPropertyEditor(prop, oflpLightAndSunblindModule)
            Case LightAndSunblindPropertyType.Enum

                'Add enum property editor
                Braretix.Gpl.UI.UIPlatforms.Common.ResourceConfiguratorManager.CreateEnumPropertyEditor(prop, oflpLightAndSunblindModule)
            Case LightAndSunblindPropertyType.Boolean

                ' Add boolean property editor
                Braretix.Gpl.UI.UIPlatforms.Common.ResourceConfiguratorManager.CreateBooleanPropertyEditor(prop, oflpLightAndSunblindModule)

        End Select

    End Sub

#End Region 'Private Methods

End Class
End Namespace
