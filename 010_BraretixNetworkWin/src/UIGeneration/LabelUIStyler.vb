Imports Braretix.Shared.Properties
Imports Braretix.Win.Controls
Imports Braretix.Network.Win.Runtime

Namespace UIGeneration
    Public Class LabelUIStyler
        Inherits UIGroupStyler

        'This member should be used to setup the Padding value applied to the controls which are supposed to edit the properties when there is a label displayed for them.
        Public Property PropertyContainerPadding As Padding
        Public Property InterGroupSpacing As Integer
        Public Property LabelFont As Font
        Public Property LabelBackColor As Color
        Public Property LabelHotTrackBackColor As Color
        Public Property AllowToggleVisibility As Boolean

        ''' <summary>
        ''' Style a group or property container control using a panel whose header is a label showing the group name.
        ''' </summary>
        ''' <param name="uiBuilder">Ui builder.</param>
        ''' <param name="propertyEditorsContainer">Property editors container.</param>
        ''' <param name="propGroup">Property group.</param>
        Public Overrides Function StyleGroup(ByVal uiBuilder As DynamicUIBuilder, ByVal propertyEditorsContainer As Control, ByVal propGroup As PropertyGroup) As Control
            'We do not style general group.
            If String.IsNullOrEmpty(propGroup.Name) Then Return propertyEditorsContainer

            ' The outer panel sizes itself to the title label plus the editors, so collapsing or
            ' emptying the group shrinks it.
            Dim outerPanel As New LabeledPropertyGroupPanel(propGroup)
            outerPanel.AutoSize = True
            outerPanel.AutoSizeMode = AutoSizeMode.GrowAndShrink
            outerPanel.Dock = DockStyle.Top

            ' Let the label 4 points higher than the preferred height
            Dim groupTitleLabel = New Label

            groupTitleLabel.BackColor = Me.LabelBackColor
            groupTitleLabel.Dock = DockStyle.Top
            groupTitleLabel.Font = Me.LabelFont
            groupTitleLabel.Height = groupTitleLabel.PreferredHeight + 4
            groupTitleLabel.Margin = New Padding(0, 0, 0, 12)
            groupTitleLabel.Padding = New Padding(4, 2, 4, 2)
            groupTitleLabel.Text = propGroup.Name
            groupTitleLabel.TextAlign = ContentAlignment.MiddleLeft

            propertyEditorsContainer.Dock = DockStyle.Fill

            outerPanel.Controls.Add(groupTitleLabel)
            outerPanel.Controls.Add(propertyEditorsContainer)

            ' Only show the label when the property editor container panel has at 
            ' least one visible control.
            groupTitleLabel.Visible = propertyEditorsContainer.PreferredSize.Height > propertyEditorsContainer.Padding.Vertical

            ' An empty group gets no padding and no bottom margin, so a hidden group takes up no
            ' space.
            propertyEditorsContainer.Padding = If(groupTitleLabel.Visible, Me.PropertyContainerPadding, New Padding(0))
            outerPanel.Margin = If(groupTitleLabel.Visible, New Padding(0, 0, 0, Me.InterGroupSpacing), New Padding(0))

            ' Editors can be shown or hidden after this point. This handler repeats the three
            ' visibility and spacing steps above, and both copies must stay the same.
            AddHandler propertyEditorsContainer.ClientSizeChanged, Sub(sender, e)
                                                                       groupTitleLabel.Visible = propertyEditorsContainer.PreferredSize.Height > propertyEditorsContainer.Padding.Vertical
                                                                       propertyEditorsContainer.Padding = If(groupTitleLabel.Visible, Me.PropertyContainerPadding, New Padding(0))
                                                                       outerPanel.Margin = If(groupTitleLabel.Visible, New Padding(0, 0, 0, Me.InterGroupSpacing), New Padding(0))
                                                                   End Sub

            'This row was added to ensure that the panel does not move from the top of the parent container when its height is changed.
            groupTitleLabel.SendToBack()

            ' The expanded state is stored under "LabelUIStyler." plus the group name. Groups with
            ' the same name in different panels share one state. It defaults to expanded when
            ' there is no stored value or no uiBuilder.
            If AllowToggleVisibility Then
                groupTitleLabel.Cursor = Cursors.Hand
                Dim propGroupExpanded As Boolean = True
                If uiBuilder IsNot Nothing Then
                    propGroupExpanded = CBool(uiBuilder.PersistentStateStore.GetState(GetType(LabelUIStyler).Name + "." + propGroup.Name, True))
                End If
                propertyEditorsContainer.Visible = propGroupExpanded
                groupTitleLabel.Image = If(propertyEditorsContainer.Visible, ResourceImageManager.GetResourceImage("DownArrowBlack"), ResourceImageManager.GetResourceImage("RightArrowBlack"))
                groupTitleLabel.ImageAlign = ContentAlignment.MiddleLeft
                ' The leading spaces leave room for the arrow image, which is aligned left under
                ' the text.
                groupTitleLabel.Text = "    " + propGroup.Name
                AddHandler groupTitleLabel.MouseEnter, Sub(sender, e)
                                                           groupTitleLabel.BackColor = Me.LabelHotTrackBackColor
                                                       End Sub
                AddHandler groupTitleLabel.MouseLeave, Sub(sender, e)
                                                           groupTitleLabel.BackColor = Me.LabelBackColor
                                                       End Sub
                AddHandler groupTitleLabel.MouseUp, Sub(sender, e)
                                                        ' The stored value is written after the toggle, so
                                                        ' it always matches what is on screen.
                                                        propertyEditorsContainer.Visible = Not propertyEditorsContainer.Visible
                                                        groupTitleLabel.Image = If(propertyEditorsContainer.Visible, ResourceImageManager.GetResourceImage("DownArrowBlack"), ResourceImageManager.GetResourceImage("RightArrowBlack"))
                                                        ' Focus moves to the outer panel, off the editors
                                                        ' that may have just been hidden.
                                                        outerPanel.Focus()
                                                        If uiBuilder IsNot Nothing Then
                                                            uiBuilder.PersistentStateStore.SetState(GetType(LabelUIStyler).Name + "." + propGroup.Name, propertyEditorsContainer.Visible)
                                                        End If
                                                    End Sub
            End If

            Return outerPanel
        End Function


    End Class
End Namespace
