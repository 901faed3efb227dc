' Shows a variable's description as a tooltip on an editor's property-name label. A single
' UltraToolTipManager created with each service instance is used for this. SetTooltip acts only
' when the bound property's owner is a SimpleVariable whose description is not null or empty. In
' every other case the label is left as it was.
Imports Braretix.Gpl.Model.Configuration.Variables
Imports Braretix.Network.Win
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolTip

Namespace Views.Template.Services
    Public Class DefaultLayoutPropertyEditorTooltipService
        Implements IPropertyEditorTooltipService

        Private m_TooltipManager As UltraToolTipManager = New UltraToolTipManager()

        Public Sub New()
            m_TooltipManager.DisplayStyle = ToolTipDisplayStyle.Standard
            m_TooltipManager.AutoPopDelay = 10000
        End Sub

        Public Sub RemoveTooltip(editor As PropertyEditor) Implements IPropertyEditorTooltipService.RemoveTooltip

        End Sub

        Public Sub SetTooltip(editor As PropertyEditor) Implements IPropertyEditorTooltipService.SetTooltip
            Dim v As SimpleVariable = TryCast(editor.BoundProperty.Owner, SimpleVariable)
            If v IsNot Nothing Then
                Dim text As String = v.Description.Value
                If Not String.IsNullOrEmpty(text) Then
                    ' The tip is attached to the name label, not to the editor's input control, so
                    ' it appears when hovering the property name.
                    m_TooltipManager.SetUltraToolTip(editor.PropertyNameLabel, New UltraToolTipInfo(text, ToolTipImage.Default, String.Empty, Infragistics.Win.DefaultableBoolean.True))
                End If
            End If
        End Sub
    End Class
End Namespace
