' Base handler for property editors that show an add button, a configure link, or both. A subclass
' builds these controls with CreateAddButton and CreateConfigureLink and stores them in a
' CommonEditorCustomizationInfo. InternalAddEditorCustomization then places them in the editor's
' ExtraControls. Each control's click is passed to the abstract OnAddButtonClick or
' OnConfigureLinkClick together with the control that was clicked.
#Region " Imports "

Imports Infragistics.Win
Imports Infragistics.Win.Misc
Imports Braretix.Network.Win.ObjectTree
Imports System.ComponentModel
Imports Braretix.Network.Win

#End Region

Namespace UIPlatforms.Common.Configuration

    Public MustInherit Class CommonDynamicUIEditorAddAndConfigureCustomizationHandler
        Inherits CommonDynamicUIEditorCustomizationHandler

#Region " Nested Types "

        ''' <summary>
        ''' Either control may be left Nothing; only the ones that are set get attached to the
        ''' editor.
        ''' </summary>
        Protected Class CommonEditorCustomizationInfo
            Inherits DynamicUIEditorCustomizationInfo

#Region " Properties "

            Public Property AddButton As UltraButton
            Public Property ConfigureLink As LinkLabel

#End Region

        End Class

#End Region

#Region " Methods "

        Public Sub New(dynamicUIControl As PropertyContainerDynamicUI)
            MyBase.New(dynamicUIControl)
        End Sub

        Protected MustOverride Sub OnAddButtonClick(button As UltraButton)
        Protected MustOverride Sub OnConfigureLinkClick(link As LinkLabel)

        Protected Overrides Sub InternalAddEditorCustomization(editor As PropertyEditor, customizationInfo As DynamicUIEditorCustomizationInfo)
            MyBase.InternalAddEditorCustomization(editor, customizationInfo)
            ' CType requires the info to be a CommonEditorCustomizationInfo or a subtype of it;
            ' any other info type throws InvalidCastException here.
            Dim commonCustomizationInfo As CommonEditorCustomizationInfo = CType(customizationInfo, CommonEditorCustomizationInfo)

            If Not commonCustomizationInfo.AddButton Is Nothing Then
                editor.ExtraControls.Add(commonCustomizationInfo.AddButton)
            End If
            If Not commonCustomizationInfo.ConfigureLink Is Nothing Then
                editor.ExtraControls.Add(commonCustomizationInfo.ConfigureLink)
            End If
        End Sub

        Protected Function CreateAddButton() As UltraButton
            Dim button As New UltraButton
            button.ShowFocusRect = False
            button.ButtonStyle = UIElementButtonStyle.Popup
            button.Appearance.Image = GplApplication.GetApplicationImage("AddDocument")
            ' Makes the button square, with each side two pixels less than the button's height at
            ' this point.
            button.Size = New Size(button.Height - 2, button.Height - 2)
            ' The lambda captures this button, so the subclass gets the button instance itself
            ' rather than the untyped sender.
            AddHandler button.Click, Sub(clickSender As Object, clickEvent As EventArgs) OnAddButtonClick(button)
            Return button
        End Function

        ''' <summary>
        ''' Overridable so that subclasses can change the link's look or text while still routing
        ''' clicks to OnConfigureLinkClick.
        ''' </summary>
        Protected Overridable Function CreateConfigureLink() As LinkLabel
            Dim link As New LinkLabel
            link.AutoSize = True
            link.Cursor = Cursors.Hand
            link.Text = "Configure..."
            link.Font = New Font("Tahoma", 8)
            link.LinkColor = Color.CornflowerBlue
            AddHandler link.Click, Sub(clickSender As Object, clickEvent As EventArgs) OnConfigureLinkClick(link)
            Return link
        End Function

#End Region

    End Class

End Namespace
