' Gives the IsBold flag of an LCD text line a compact editor, shown horizontally with the text
' "B". Only properties whose owner is a CommonLcdScreenTextLineInfo are considered, and of those
' only IsBold is accepted. Both methods use the same Select Case True test, so supporting another
' property requires changes to both.
Imports Braretix.Gpl.Model.Configuration.Common.ViewModel
Imports Braretix.Network.Win
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Properties

Namespace UIPlatforms.Common.Configuration

    ''' <summary>
    ''' Customization handler that will customize <see cref="CommonLcdScreenTextLineInfo"/> editors
    ''' </summary>
    Public Class CommonDynamicUILcdLineEditorCustomizationHandler
        Inherits DynamicUICustomizationHandler

        Public Overrides ReadOnly Property CustomizesPropertyEditors As Boolean
            Get
                Return True
            End Get
        End Property

        Public Sub New(dynamicUIControl As PropertyContainerDynamicUI)
            MyBase.New(dynamicUIControl)
        End Sub

        Public Overrides Function CanCustomizePropertyEditor(prop As ObjectProperty, editor As PropertyEditor) As Boolean
            ' Checking the owner type first keeps the CType below from failing on other owners.
            If TypeOf prop.Owner IsNot CommonLcdScreenTextLineInfo Then Return False

            Dim textLine As CommonLcdScreenTextLineInfo = CType(prop.Owner, CommonLcdScreenTextLineInfo)

            ' Select Case True picks the first Case whose expression is True; Is compares the
            ' ObjectProperty instance by identity.
            Select Case True
                Case prop Is textLine.IsBold
                    Return True

                Case Else
                    Return False
            End Select
        End Function

        Public Overrides Sub CustomizePropertyEditor(prop As ObjectProperty, editor As PropertyEditor)
            Dim textLine As CommonLcdScreenTextLineInfo = CType(prop.Owner, CommonLcdScreenTextLineInfo)

            Select Case True
                Case prop Is textLine.IsBold
                    ' CType throws if the IsBold editor is not a BooleanPropertyEditor.
                    Dim boolEditor As BooleanPropertyEditor = CType(editor, BooleanPropertyEditor)
                    ' A single letter acts as the bold toggle label in the line editor.
                    boolEditor.OnText = "B"
                    boolEditor.DisplayMode = PropertyEditorDisplayMode.TextualHorizontal
                    boolEditor.EditingStyle = BooleanEditingStyle.Uncheck

            End Select
        End Sub
    End Class

End Namespace
