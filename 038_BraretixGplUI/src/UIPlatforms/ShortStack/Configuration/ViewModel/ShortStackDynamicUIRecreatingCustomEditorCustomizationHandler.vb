' Supplies its own editors in place of the default ones for two properties: a wireless module
' resource's ModuleType and a variable reference's DataPointPath. CanCreatePropertyEditor picks
' these out by object identity. CreatePropertyEditor then builds the matching editor and gives it
' the device platform or device before binding the property. No editor is customized after
' creation.
Imports Braretix.Gpl.Model.Configuration.ShortStack.Variables
Imports Braretix.Gpl.Model.Configuration.ShortStack.ViewModel
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Network.Win
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Properties

Namespace UIPlatforms.ShortStack.Configuration.ViewModel
    ''' <summary>
    ''' Customization handler for recreating custom editors if their base definition changes
    ''' </summary>
    ''' <remarks>
    ''' Typically when the base definition of the custom editor is changed and refreshed
    ''' </remarks>
    Public Class ShortStackDynamicUIRecreatingCustomEditorCustomizationHandler
        Inherits DynamicUICustomizationHandler

        Public Overrides ReadOnly Property CustomizesPropertyEditors As Boolean
            Get
                Return True
            End Get
        End Property

        Public Sub New(ByVal dynamicUIControl As PropertyContainerDynamicUI)
            MyBase.New(dynamicUIControl)
        End Sub

        ''' <summary>
        ''' The editors this handler creates need no further customization.
        ''' </summary>
        Public Overrides Function CanCustomizePropertyEditor(ByVal prop As ObjectProperty, ByVal editor As PropertyEditor) As Boolean
            Return False
        End Function

        Public Overrides Sub CustomizePropertyEditor(ByVal prop As ObjectProperty, ByVal editor As PropertyEditor)
        End Sub

        Public Overrides Function CanCreatePropertyEditor(ByVal prop As ObjectProperty,
                                                          ByVal e As EditorCreatingEventArgs) As Boolean
            ' Identity comparison: only the module resource's own ModuleType object is accepted,
            ' not another property with the same name.
            If TypeOf prop.Owner Is ShortStackWirelessModuleResourceViewModel Then
                Dim wirelessSensorResource = TryCast(prop.Owner, ShortStackWirelessModuleResourceViewModel)

                Return prop Is wirelessSensorResource.ModuleType
            ElseIf TypeOf prop.Owner Is ShortStackVariableReference Then
                Dim varReference = TryCast(prop.Owner, ShortStackVariableReference)

                Return prop Is varReference.DataPointPath
            End If

            ' Any other owner or property gets no editor from this handler.
            Return False
        End Function

        Public Overrides Sub CreatePropertyEditor(ByVal prop As ObjectProperty,
                                                  ByVal e As EditorCreatingEventArgs)
            ' Only the owner type is tested here, so the exact property check depends on
            ' CanCreatePropertyEditor having been called first.
            If TypeOf prop.Owner Is ShortStackWirelessModuleResourceViewModel Then
                Dim wirelessSensorResource = TryCast(prop.Owner, ShortStackWirelessModuleResourceViewModel)

                ' The editor needs the module's device platform, which it receives before the
                ' property is bound.
                e.Editor = New ShortStackWirelessSensorPropertyEditor With {
                    .Platform = wirelessSensorResource.ModelResource.DevicePlatform
                }
                ' The label is the property's display name followed by a colon.
                e.Editor.PropertyName = wirelessSensorResource.ModuleType.DisplayName & ":"

                ' This is the same object as prop, given that CanCreatePropertyEditor matched it
                ' by identity.
                e.Editor.BoundProperty = wirelessSensorResource.ModuleType
            ElseIf TypeOf prop.Owner Is ShortStackVariableReference Then
                e.Editor = New ShortStackDataPointEditor
                e.Editor.PropertyName = "Data point path:"
                ' The data point editor receives the reference's device before binding.
                CType(e.Editor, ShortStackDataPointEditor).Device = CType(prop.Owner, ShortStackVariableReference).Device

                e.Editor.BoundProperty = prop
            End If
        End Sub
    End Class
End Namespace
