' Places a header label above a container of property editors for one PropertyGroup, inside a
' top-docked panel that grows and shrinks with its content. The label shows only when the
' container holds more than its own padding, and the container padding and panel margin follow
' that visibility. When toggling is allowed, releasing the mouse on the label collapses or expands
' the container and swaps the arrow image. It also stores the expanded state in the UI builder's
' persistent store, so a rebuilt panel reopens the same way. Handlers of LabelMouseUp can cancel
' the toggle.
Imports Braretix.Gpl.Layout.Default.Views.Template.Editors
Imports Braretix.Network.Win
Imports Braretix.Network.Win.UIGeneration
Imports Braretix.Network.Win.Runtime
Imports Braretix.Shared.Properties

Namespace Views.Template.UIGeneration

    Public Class DefaultLayoutGroupHeaderPanel
        Inherits Panel

        Private m_lbl As Label
        Private m_propertyEditorsContainer As Control


        Private m_propGroup As PropertyGroup
        Private m_AllowToggleVisibility As Boolean = True

        ''' <summary>
        ''' Applied to the editor container only while the label is visible. The values are left,
        ''' top, right and bottom.
        ''' </summary>
        Private m_PropertyContainerPadding As Padding = New Padding(16, 4, 0, 8)
        ''' <summary>
        ''' Bottom margin of the whole panel below a visible group. The margin is zero when the
        ''' label is hidden.
        ''' </summary>
        Private m_InterGroupSpacing As Integer = 8
        Private m_LabelBackColor As Color = Color.FromArgb(255, 240, 242, 245)
        Private m_LabelHotTrackBackColor As Color = Color.FromArgb(255, 229, 245, 253)
        Private m_UIBuilder As DynamicUIBuilder

        Public Event LabelMouseUp(sender As Object, e As DefaultLayoutCancelableMouseEventArgs)


        Public Property LabelBackColor As Color
            Get
                Return m_LabelBackColor
            End Get
            Set(value As Color)
                m_LabelBackColor = value
                m_lbl.BackColor = m_LabelBackColor
            End Set
        End Property

        Public Property LabelFont As Font
            Get
                Return m_lbl.Font
            End Get
            Set(value As Font)
                m_lbl.Font = value
            End Set
        End Property

        Public Property AllowToggleVisibility As Boolean
            Get
                Return m_AllowToggleVisibility
            End Get
            Set(value As Boolean)
                m_AllowToggleVisibility = value
                ' Rewires the label at once, so turning the flag off or on changes the cursor and
                ' the click handling immediately.
                HandleLabelEvents()
            End Set
        End Property


        Public Property PropertyContainerPadding As Padding
            Get
                Return m_PropertyContainerPadding
            End Get
            Set(value As Padding)
                m_PropertyContainerPadding = value
                StylePaddingAndMargins()
            End Set
        End Property


        Public Property InterGroupSpacing() As Integer
            Get
                Return m_InterGroupSpacing
            End Get
            Set(value As Integer)
                m_InterGroupSpacing = value
                StylePaddingAndMargins()
            End Set
        End Property

        Public Property LabelHotTrackBackColor() As Color
            Get
                Return m_LabelHotTrackBackColor
            End Get
            Set(value As Color)
                ' Nothing is repainted here. The new colour is used on the next MouseEnter.
                m_LabelHotTrackBackColor = value
            End Set
        End Property


        Public Sub New(ByVal uiBuilder As DynamicUIBuilder, propertyEditorsContainer As Control, propGroup As PropertyGroup)
            AutoSize = True
            AutoSizeMode = Windows.Forms.AutoSizeMode.GrowAndShrink
            Dock = DockStyle.Top

            m_propertyEditorsContainer = propertyEditorsContainer
            m_propGroup = propGroup
            m_UIBuilder = uiBuilder

            m_lbl = New Label
            m_lbl.Dock = DockStyle.Top
            ' The extra 4 pixels cover the 2 top and 2 bottom label padding set two lines below.
            m_lbl.Height = m_lbl.PreferredHeight + 4
            m_lbl.Margin = New Padding(0, 0, 0, 12)
            m_lbl.Padding = New Padding(4, 2, 4, 2)
            m_lbl.Text = m_propGroup.Name
            m_lbl.TextAlign = ContentAlignment.MiddleLeft
            ' The Tag carries the group, so code that receives the label as sender can reach its
            ' group.
            m_lbl.Tag = m_propGroup

            ' Fill takes whatever space the top-docked label leaves.
            m_propertyEditorsContainer.Dock = DockStyle.Fill

            Controls.Add(m_lbl)
            Controls.Add(m_propertyEditorsContainer)

            ' Re-runs the same logic as StylePaddingAndMargins whenever the container resizes, so
            ' the header appears or disappears as editors come and go. Example: an empty container
            ' whose preferred height is just 4 + 8 = 12 of padding gives 12 > 12 = False. The
            ' label hides and the padding drops to zero.
            AddHandler m_propertyEditorsContainer.ClientSizeChanged,
                Sub(sender As Object, e As EventArgs)
                    m_lbl.Visible = m_propertyEditorsContainer.PreferredSize.Height > m_propertyEditorsContainer.Padding.Vertical
                    m_propertyEditorsContainer.Padding = If(m_lbl.Visible, m_PropertyContainerPadding, New Padding(0))
                    Margin = If(m_lbl.Visible, New Padding(0, 0, 0, m_InterGroupSpacing), New Padding(0))
                End Sub

            ' WinForms docks in reverse z-order, so sending the label to the back lets it claim
            ' the top edge before the Fill container.
            m_lbl.SendToBack()

            StylePanel()
        End Sub

        Private Sub StylePanel()
            StylePaddingAndMargins()
            HandleLabelEvents()
        End Sub

        Private Sub StylePaddingAndMargins()
            m_lbl.Visible = m_propertyEditorsContainer.PreferredSize.Height > m_propertyEditorsContainer.Padding.Vertical
            m_propertyEditorsContainer.Padding = If(m_lbl.Visible, m_PropertyContainerPadding, New Padding(0))
            Margin = If(m_lbl.Visible, New Padding(0, 0, 0, m_InterGroupSpacing), New Padding(0))
        End Sub

        Private Sub HandleLabelEvents()
            ' Handlers are removed first so that repeated calls through the AllowToggleVisibility
            ' setter never attach them twice.
            RemoveHandler m_lbl.MouseEnter, AddressOf OnLabelMouseEnter
            RemoveHandler m_lbl.MouseLeave, AddressOf OnLabelMouseLeave
            RemoveHandler m_lbl.MouseUp, AddressOf OnLabelMouseUp

            If m_AllowToggleVisibility Then
                m_lbl.Cursor = Cursors.Hand
                Dim isVisible As Boolean = True

                If m_UIBuilder IsNot Nothing Then
                    ' The key is the base LabelUIStyler type name plus the group name, so a group
                    ' named "General" uses "LabelUIStyler.General". Without a builder, or without
                    ' a stored value, the group starts expanded.
                    isVisible = CBool(m_UIBuilder.PersistentStateStore.GetState(GetType(LabelUIStyler).Name & "." & m_propGroup.Name, True))
                End If

                m_propertyEditorsContainer.Visible = isVisible
                m_lbl.Image = If(m_propertyEditorsContainer.Visible, ResourceImageManager.GetResourceImage("DownArrowBlack"), ResourceImageManager.GetResourceImage("RightArrowBlack"))
                m_lbl.ImageAlign = ContentAlignment.MiddleLeft
                ' The leading spaces leave room for the left-aligned arrow image.
                m_lbl.Text = "    " & m_propGroup.Name

                AddHandler m_lbl.MouseEnter, AddressOf OnLabelMouseEnter
                AddHandler m_lbl.MouseLeave, AddressOf OnLabelMouseLeave
                AddHandler m_lbl.MouseUp, AddressOf OnLabelMouseUp
            Else
                m_lbl.Cursor = Cursors.Default
            End If
        End Sub

        Public Sub ToggleVisibility()
            m_propertyEditorsContainer.Visible = Not m_propertyEditorsContainer.Visible

            m_lbl.Image = If(m_propertyEditorsContainer.Visible, ResourceImageManager.GetResourceImage("DownArrowBlack"), ResourceImageManager.GetResourceImage("RightArrowBlack"))
            Me.Focus()

            If m_UIBuilder IsNot Nothing Then
                ' Saved after the flip, so the stored value is the new visibility.
                m_UIBuilder.PersistentStateStore.SetState(GetType(LabelUIStyler).Name & "." & m_propGroup.Name, m_propertyEditorsContainer.Visible)
            End If
        End Sub

        ''' <summary>
        ''' LabelMouseUp is raised before anything changes, and the toggle runs only if no handler
        ''' set Cancel.
        ''' </summary>
        Protected Overridable Sub OnLabelMouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
            Dim defaultCancelableMouseEventArgs = New DefaultLayoutCancelableMouseEventArgs(e)
            RaiseEvent LabelMouseUp(sender, defaultCancelableMouseEventArgs)

            If defaultCancelableMouseEventArgs.Cancel Then
                Return
            End If

            ToggleVisibility()
        End Sub

        Private Sub OnLabelMouseEnter(ByVal sender As Object, e As EventArgs)
            If m_AllowToggleVisibility Then
                m_lbl.BackColor = m_LabelHotTrackBackColor
            End If
        End Sub

        Private Sub OnLabelMouseLeave(ByVal sender As Object, e As EventArgs)
            If m_AllowToggleVisibility Then
                m_lbl.BackColor = m_LabelBackColor
            End If
        End Sub

    End Class

End Namespace
