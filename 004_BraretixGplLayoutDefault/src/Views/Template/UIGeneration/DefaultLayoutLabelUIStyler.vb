' Overrides group styling so that each named property group is wrapped in a
' DefaultLayoutGroupHeaderPanel. The styler copies its label colours, font, padding and spacing to
' the panel and always enables toggling. It then announces the panel through NotifyGroupStyled and
' returns the panel in place of the container.
Imports Braretix.Network.Win
Imports Braretix.Network.Win.UIGeneration
Imports Braretix.Shared.Properties

Namespace Views.Template.UIGeneration
    Public Class DefaultLayoutLabelUIStyler
        Inherits LabelUIStyler

        Public Sub New()

        End Sub

        Public Overrides Function StyleGroup(uiBuilder As DynamicUIBuilder, propertyEditorsContainer As System.Windows.Forms.Control, propGroup As PropertyGroup) As System.Windows.Forms.Control
            ' A group with a null or empty name gets no header, and its container is returned
            ' unchanged.
            If String.IsNullOrEmpty(propGroup.Name) Then
                Return propertyEditorsContainer
            Else
                Dim gp As DefaultLayoutGroupHeaderPanel = New DefaultLayoutGroupHeaderPanel(uiBuilder, propertyEditorsContainer, propGroup)

                gp.LabelBackColor = Me.LabelBackColor
                gp.LabelFont = Me.LabelFont
                ' The setter reads the persisted expanded state, so the container's visibility is
                ' restored here.
                gp.AllowToggleVisibility = True
                gp.PropertyContainerPadding = Me.PropertyContainerPadding
                gp.InterGroupSpacing = Me.InterGroupSpacing
                gp.LabelHotTrackBackColor = Me.LabelHotTrackBackColor

                NotifyGroupStyled(New PropertyGroupStyledEventArgs(propGroup, gp))

                Return gp
            End If
        End Function

    End Class

End Namespace
