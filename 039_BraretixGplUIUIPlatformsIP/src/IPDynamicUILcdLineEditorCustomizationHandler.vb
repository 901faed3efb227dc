' Shows the bold flag of an LCD text line as a standard checkbox labelled "B".
' CanCustomizePropertyEditor accepts only the IsBold property of a LcdScreenTextLineInfo, and
' CustomizePropertyEditor then applies the display settings.
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Network.Win
Imports Braretix.Shared.Properties

Public Class IPDynamicUILcdLineEditorCustomizationHandler
    Inherits ObjectTree.DynamicUICustomizationHandler
    Public Sub New(ByVal dynamicUIControl As ObjectTree.PropertyContainerDynamicUI)
        MyBase.New(dynamicUIControl)
    End Sub

    Public Overrides ReadOnly Property CustomizesPropertyEditors As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides Function CanCustomizePropertyEditor(ByVal prop As ObjectProperty, ByVal editor As PropertyEditor) As Boolean

        If TypeOf prop.Owner IsNot LcdScreenTextLineInfo Then
            Return False
        End If

        Dim infos As LcdScreenTextLineInfo = DirectCast(prop.Owner, LcdScreenTextLineInfo)

        Dim res As Boolean = False
        If prop Is infos.IsBold Then
            res = True
        Else
            res = False
        End If

        Return res
    End Function

    Public Overrides Sub CustomizePropertyEditor(ByVal prop As ObjectProperty, ByVal editor As PropertyEditor)
        ' The DirectCast relies on CanCustomizePropertyEditor having confirmed the owner type.
        Dim infos As LcdScreenTextLineInfo = DirectCast(prop.Owner, LcdScreenTextLineInfo)

        If prop Is infos.IsBold Then
            ' The editor for IsBold must be a BooleanPropertyEditor, or DirectCast throws
            ' InvalidCastException.
            Dim BooleanEditor As BooleanPropertyEditor = DirectCast(editor, BooleanPropertyEditor)
            BooleanEditor.OnText = "B"
            BooleanEditor.DisplayMode = PropertyEditorDisplayMode.Standard
            BooleanEditor.EditingStyle = BooleanEditingStyle.CheckBox
        End If
    End Sub
End Class
