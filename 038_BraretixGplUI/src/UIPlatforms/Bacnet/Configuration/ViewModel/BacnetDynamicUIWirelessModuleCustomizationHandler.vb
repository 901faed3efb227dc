' Replaces the editor for the ModuleType property of wireless module resources with a
' BacnetWirelessSensorPropertyEditor tied to the resource's device platform. This handler never
' changes editors that were already created. The engine first asks CanCreatePropertyEditor, then
' CreatePropertyEditor fills the editor into the event arguments.
Imports Braretix.Gpl.Model.Configuration.Bacnet.ViewModel
Imports Braretix.Network.Win
Imports Braretix.Shared.Properties
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Gpl.Model.Configuration.Bacnet

Namespace UIPlatforms.Bacnet.Configuration.ViewModel
Public Class BacnetDynamicUIWirelessModuleCustomizationHandler
    Inherits DynamicUICustomizationHandler

#Region " Public Methods "
    Public Sub New(ByVal dynamicUIControl As PropertyContainerDynamicUI)
        MyBase.New(dynamicUIControl)

    End Sub
#End Region

#Region " Private Fields "
    Private m_EnumHelper As BacnetEnumerationEditorHelper
    Private m_BinaryMode As Boolean = False
#End Region


#Region " Private Methods "
    Public Overrides ReadOnly Property CustomizesPropertyEditors() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' The ModuleType editor is created whole in CreatePropertyEditor; created editors are left as
    ''' they are.
    ''' </summary>
    Public Overrides Function CanCustomizePropertyEditor(ByVal prop As ObjectProperty, ByVal editor As PropertyEditor) As Boolean
        Return False
    End Function

    Public Overrides Sub CustomizePropertyEditor(ByVal prop As ObjectProperty, ByVal editor As PropertyEditor)
    End Sub

    ''' <summary>
    ''' Only the ModuleType property of a wireless module resource view model, matched by reference,
    ''' gets the custom editor.
    ''' </summary>
    Public Overrides Function CanCreatePropertyEditor(ByVal prop As ObjectProperty, ByVal e As EditorCreatingEventArgs) As Boolean
        Dim resource As BacnetWirelessModuleResourceViewModel = TryCast(prop.Owner, BacnetWirelessModuleResourceViewModel)
        Return (resource IsNot Nothing AndAlso prop Is resource.ModuleType)
    End Function


    Public Overrides Sub CreatePropertyEditor(ByVal prop As ObjectProperty, ByVal e As EditorCreatingEventArgs)
        Dim resource As BacnetWirelessModuleResourceViewModel = TryCast(prop.Owner, BacnetWirelessModuleResourceViewModel)

        If resource IsNot Nothing Then
            ' The platform comes from the underlying model resource, reached through the
            ' BacnetResourceViewModel base.
            e.Editor = New BacnetWirelessSensorPropertyEditor() With {.Platform = DirectCast(resource, BacnetResourceViewModel).ModelResource.DevicePlatform}
            ' The label is the display name followed by a colon, so a display name of Type shows
            ' as "Type:".
            e.Editor.PropertyName = resource.ModuleType.DisplayName & ":"
            e.Editor.BoundProperty = resource.ModuleType
        End If
    End Sub
#End Region

End Class
End Namespace
