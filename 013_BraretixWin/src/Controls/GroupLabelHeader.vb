Option Explicit On
Option Strict On

Namespace Controls

    ''' <summary>
    ''' Represents a Group Label Header
    ''' </summary>
    Public Class GroupLabelHeader
        Inherits Panel

#Region " Private Declarations "
        ''' <summary>
        ''' The tools panel is docked right and the label docked top; mouse enter and leave on both
        ''' drive the hot-track back color.
        ''' </summary>
        Private WithEvents m_ToolsPanel As New System.Windows.Forms.FlowLayoutPanel
        Private WithEvents m_Label As New Label
        Private m_LabelText As String
        Private m_NormalBackColor As Color = Color.Empty
        ''' <summary>
        ''' Color.Empty means not set: while hot tracking, RefreshBackColor then falls back to
        ''' NormalBackColor.
        ''' </summary>
        Private m_HotTrackBackColor As Color = Color.Empty
        Private m_HotTracking As Boolean
        Private m_ShowExpansionIndicator As Boolean
        ''' <summary>
        ''' Starts as NoExpander, so the label shows no indicator image until another indicator is
        ''' set.
        ''' </summary>
        Private m_ExpansionIndicator As ExpansionIndicator = ExpansionIndicator.NoExpander
        Private m_ExpansionIndicatorExpandedImage As Image
        Private m_ExpansionIndicatorCollapsedImage As Image
#End Region

#Region " Public Delegates "
        ''' <summary>
        ''' Represents the method that handles the <see cref="ExpansionIndicatorChanged"/> event.
        ''' </summary>
        Public Delegate Sub ExpansionIndicatorChangedEventHandler(ByVal sender As Object, ByVal e As ExpansionIndicatorEventArgs)
#End Region

#Region " Public Events "
        ''' <summary>
        ''' Occurs when <see cref="ExpansionIndicator"/> changed
        ''' </summary>
        Public Event ExpansionIndicatorChanged As ExpansionIndicatorChangedEventHandler
#End Region

#Region " Public Properties "
        ''' <summary>
        ''' Gets or sets the value the indicates whether to show/hide <see cref="ExpansionIndicator"/>
        ''' </summary>
        ''' <value>
        ''' true if Show ExpansionIndicator; otherwise, false.
        ''' </value>
        Public Property ShowExpansionIndicator() As Boolean
            Get
                Return Me.m_ShowExpansionIndicator
            End Get
            Set(ByVal value As Boolean)
                ' Both refreshes are needed because the flag controls the leading spaces in the
                ' label text as well as the image.
                If Me.m_ShowExpansionIndicator <> value Then
                    m_ShowExpansionIndicator = value
                    RefreshLabelText()
                    RefreshExpansionIndicator()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the <see cref="ExpansionIndicator"/> for this header.
        ''' </summary>
        ''' <value>
        ''' The Expansion Indicator.
        ''' </value>
        Public Property ExpansionIndicator() As ExpansionIndicator
            Get
                Return Me.m_ExpansionIndicator
            End Get
            Set(ByVal value As ExpansionIndicator)
                ' Assigning the current value does nothing, including not raising
                ' ExpansionIndicatorChanged.
                If Me.m_ExpansionIndicator <> value Then
                    Dim previousIndicator = Me.m_ExpansionIndicator
                    Me.m_ExpansionIndicator = value
                    ' Cursor and image are updated before the event, so handlers already see the
                    ' header in its new state.
                    RefreshLabelCursor()
                    RefreshExpansionIndicator()
                    OnExpansionIndicatorChanged(previousIndicator, value)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the Image to be displayed when <see cref="ExpansionIndicator"/> is in the Expanded state.
        ''' </summary>
        ''' <value>
        ''' The Expanded Image.
        ''' </value>
        Public Property ExpansionIndicatorExpandedImage() As Image
            Get
                Return Me.m_ExpansionIndicatorExpandedImage
            End Get
            Set(ByVal value As Image)
                ' Reference comparison; the refresh only runs when this image is the one currently
                ' shown.
                If Not Me.m_ExpansionIndicatorExpandedImage Is value Then
                    Me.m_ExpansionIndicatorExpandedImage = value
                    If Me.m_ExpansionIndicator = ExpansionIndicator.Expanded Then
                        RefreshExpansionIndicator()
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the Image to be displayed when <see cref="ExpansionIndicator"/> is in the Collapsed state.
        ''' </summary>
        ''' <value>
        ''' The Collapsed Image.
        ''' </value>
        Public Property ExpansionIndicatorCollapsedImage() As Image
            Get
                Return Me.m_ExpansionIndicatorCollapsedImage
            End Get
            Set(ByVal value As Image)
                ' Reference comparison; the refresh only runs when this image is the one currently
                ' shown.
                If Not Me.m_ExpansionIndicatorCollapsedImage Is value Then
                    Me.m_ExpansionIndicatorCollapsedImage = value
                    If Me.m_ExpansionIndicator = ExpansionIndicator.Collapsed Then
                        RefreshExpansionIndicator()
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the normal background color of this header.
        ''' </summary>
        ''' <value>
        ''' The Normal Background Color.
        ''' </value>
        Public Property NormalBackColor() As Color
            Get
                Return Me.m_NormalBackColor
            End Get
            Set(ByVal value As Color)
                If Me.m_NormalBackColor <> value Then
                    Me.m_NormalBackColor = value
                    'If not hot tracking then update back color.
                    If Not m_HotTracking Then
                        RefreshBackColor()
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the hot track background color of this header.
        ''' </summary>
        ''' <value>The Hot Track Background Color.</value>
        Public Property HotTrackBackColor() As Color
            Get
                Return Me.m_HotTrackBackColor
            End Get
            Set(ByVal value As Color)
                If Me.m_HotTrackBackColor <> value Then
                    Me.m_HotTrackBackColor = value
                    'Only update if hot tracking
                    If Me.m_HotTracking Then
                        RefreshBackColor()
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets label text of the header label
        ''' </summary>
        ''' <value>
        ''' The Label Text.
        ''' </value>
        Public Property LabelText() As String
            Get
                Return Me.m_LabelText
            End Get
            Set(ByVal value As String)
                ' String.Equals treats Nothing and an empty string as different, so changing one
                ' to the other still refreshes the label.
                If Not String.Equals(Me.m_LabelText, value) Then
                    Me.m_LabelText = value
                    RefreshLabelText()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets label font of header label.
        ''' </summary>
        Public Property LabelFont() As Font
            Get
                Return Me.m_Label.Font
            End Get
            Set(ByVal value As Font)
                ' No equality check here, so every assignment sets the font and, with AutoSize,
                ' recomputes the label height from PreferredHeight.
                Me.m_Label.Font = value

                'Header should react to the label font change. It is a visual change.
                If AutoSize Then
                    Me.m_Label.Height = Me.m_Label.PreferredHeight
                End If
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the offset for the tools panel from right.
        ''' </summary>
        ''' <Remarks>
        ''' The tools will always be right aligned.
        ''' Hence there is no offset required for left.
        ''' </Remarks>
        Public Property ToolsRightOffset As Integer
            Get
                Return Me.m_ToolsPanel.Padding.Right
            End Get
            Set(ByVal value As Integer)
                ' Only the right padding changes; for example Padding (0,0,0,0) with a value of 8
                ' becomes (0,0,8,0).
                Me.m_ToolsPanel.Padding = New Padding(Me.m_ToolsPanel.Padding.Left, Me.m_ToolsPanel.Padding.Top, value, Me.m_ToolsPanel.Padding.Bottom)
            End Set
        End Property

        ''' <summary>
        ''' Gets the collection of controls to be displayed in the tool panel.
        ''' </summary>
        ''' <remarks>
        ''' ToolsPanel auto shows and hides. Therefore, the owner of the ToolsPanel
        ''' should not change the Visible property.
        ''' </remarks>
        Public ReadOnly Property Tools As ControlCollection
            Get
                ' Adding or removing controls here hooks hot tracking on each tool and toggles the
                ' tools panel's visibility through the ControlAdded and ControlRemoved handlers.
                Return Me.m_ToolsPanel.Controls
            End Get
        End Property

#End Region

#Region " Public Construtor "
        ''' <summary>
        ''' Initializes a new instance of the <see cref="GroupLabelHeader"/>.
        ''' </summary>
        Public Sub New()

            'Configure the tools panel.
            Me.m_ToolsPanel.Dock = DockStyle.Right
            ' Tools stay on one row, and with GrowAndShrink the panel's width follows its tools.
            Me.m_ToolsPanel.WrapContents = False
            Me.m_ToolsPanel.FlowDirection = FlowDirection.LeftToRight
            Me.m_ToolsPanel.AutoSize = True
            Me.m_ToolsPanel.AutoSizeMode = AutoSizeMode.GrowAndShrink
            Me.m_ToolsPanel.Padding = New Padding(0, 0, 0, 0)

            'Configure the default visibility.
            'We will play with this once we know that there are
            'tools being added and removed
            Me.m_ToolsPanel.Visible = False

            'Configure the label
            Me.m_Label.Padding = New Padding(4, 2, 4, 2)
            Me.m_Label.TextAlign = ContentAlignment.MiddleLeft
            Me.m_Label.ImageAlign = ContentAlignment.MiddleLeft
            Me.m_Label.Dock = System.Windows.Forms.DockStyle.Top

            'Initialize last known back color.
            Me.m_NormalBackColor = Me.BackColor

            'Add the controls
            Me.Controls.Add(Me.m_ToolsPanel)
            ' Docking is laid out from the back of the z-order forward, so the tools panel sent to
            ' the back below claims the right edge first and the top-docked label takes the rest.
            Me.Controls.Add(Me.m_Label)

            'Send the tools panel to the back
            'This is done such that label fills properly
            'when tools panel is doesnt takes up the space.
            Me.m_ToolsPanel.SendToBack()
        End Sub
#End Region

#Region " Label & Panel event handler methods "
        ''' <summary>
        ''' Handles mouse up event on the label control.
        ''' </summary>
        ''' <param name="sender">The sender of the event.</param>
        ''' <param name="e">Mouse Event Arguments.</param>
        Private Sub OnLabelMouseUp(sender As Object, e As MouseEventArgs) Handles m_Label.MouseUp
            'Call the ancestor event.
            Me.OnMouseUp(e)
        End Sub

        ''' <summary>
        ''' Handles mouse down event on the label control.
        ''' </summary>
        ''' <param name="sender">The sender of the event.</param>
        ''' <param name="e">Mouse Event Arguments.</param>
        Private Sub OnLabelMouseDown(sender As Object, e As MouseEventArgs) Handles m_Label.MouseDown
            'Call the ancestor event.
            Me.OnMouseDown(e)
        End Sub
#End Region

#Region " Private Methods - Refresh Methods "
        ''' <summary>
        ''' Refreshes the label text.
        ''' </summary>
        Private Sub RefreshLabelText()
            ' The four spaces leave room for the MiddleLeft indicator image so the text does not
            ' overlap it; how much room they make depends on the label font.
            If Me.ShowExpansionIndicator Then
                Me.m_Label.Text = "    " & Me.LabelText
            Else
                Me.m_Label.Text = Me.LabelText
            End If
        End Sub

        ''' <summary>
        ''' Refreshes the label cursor appropriately.
        ''' </summary>
        Private Sub RefreshLabelCursor()
            'Configure the cursor based on the indicator value.
            Select Case Me.ExpansionIndicator
                ' The hand cursor marks the label as clickable whenever the indicator is Expanded
                ' or Collapsed.
                Case ExpansionIndicator.NoExpander
                    'No expander means arrow
                    Me.m_Label.Cursor = Cursors.Arrow
                Case Else
                    'All others hand
                    Me.m_Label.Cursor = Cursors.Hand
            End Select
        End Sub

        ''' <summary>
        ''' Refreshes the expansion indicator based on the <see cref="ExpansionIndicator"/>
        ''' </summary>
        Private Overloads Sub RefreshExpansionIndicator()
            ' Starting from Nothing means a hidden indicator, NoExpander, or an unset image all
            ' clear the label image.
            Dim indicatorImage As Image = Nothing
            If Me.ShowExpansionIndicator Then
                Select Case Me.ExpansionIndicator
                    Case ExpansionIndicator.Expanded
                        indicatorImage = Me.m_ExpansionIndicatorExpandedImage
                    Case ExpansionIndicator.Collapsed
                        indicatorImage = Me.m_ExpansionIndicatorCollapsedImage
                End Select
            End If
            Me.m_Label.Image = indicatorImage
        End Sub

        ''' <summary>
        ''' Raises the <see cref="ExpansionIndicatorChanged"/> event.
        ''' </summary>
        ''' <param name="oldIndicator">The old indicator.</param>
        ''' <param name="newIndicator">The new indicator.</param>
        Private Sub OnExpansionIndicatorChanged(ByVal oldIndicator As ExpansionIndicator, ByVal newIndicator As ExpansionIndicator)
            ' Raised synchronously; LabeledGroupPanel shows or hides its body inside its handler
            ' before this returns.
            RaiseEvent ExpansionIndicatorChanged(Me, New ExpansionIndicatorEventArgs(oldIndicator, newIndicator))
        End Sub
#End Region

#Region " Back Color Methods "
        ''' <summary>
        ''' Handles the mouse enter event of the hot track.
        ''' </summary>
        ''' <param name="sender">The sender of the event.</param>
        ''' <param name="e">The event data.</param>
        Private Sub OnHotTrackMouseEnter(sender As Object, e As EventArgs) Handles m_ToolsPanel.MouseEnter, m_Label.MouseEnter
            'Update hot tracking.
            Me.m_HotTracking = True
            ' The label, the tools panel and every tool share this handler, so entering any of
            ' them highlights the whole header.
            RefreshBackColor()
        End Sub

        ''' <summary>
        ''' Handles the mouse leave event of the hot track. 
        ''' </summary>
        ''' <param name="sender">The sender of the event.</param>
        ''' <param name="e">The event data.</param>
        Private Sub OnHotTrackMouseLeave(sender As Object, e As EventArgs) Handles m_ToolsPanel.MouseLeave, m_Label.MouseLeave
            'MouseLeave is getting fired when moving across the label/control.
            'Checking the screen coordinates of the control against the mouse 
            'position solves this problem.
            Me.m_HotTracking = Me.RectangleToScreen(Me.ClientRectangle).Contains(Cursor.Position)
            ' Cursor.Position is in screen coordinates, which is why the client rectangle is
            ' converted with RectangleToScreen before the check.
            RefreshBackColor()
        End Sub

        ''' <summary>
        ''' Refreshes the background color based on <see cref="GroupLabelHeader.m_HotTracking"/>.
        ''' </summary>
        Private Sub RefreshBackColor()
            ' Starting from the current color means nothing changes when both colors are Empty.
            Dim newBackColor As Color = Me.BackColor
            If m_HotTracking Then
                'Only update when hot tracking color is not empty.
                If Not HotTrackBackColor = Color.Empty Then
                    ' Used only when a hot-track color is set; otherwise NormalBackColor is used,
                    ' if set.
                    newBackColor = Me.HotTrackBackColor
                ElseIf Not NormalBackColor = Color.Empty Then
                    newBackColor = Me.NormalBackColor
                End If
            ElseIf Not NormalBackColor = Color.Empty Then
                newBackColor = Me.NormalBackColor
            End If

            ' Assigning only on a difference avoids a needless BackColorChanged and repaint.
            If Not newBackColor = Me.BackColor Then
                Me.BackColor = newBackColor
            End If
        End Sub
#End Region

#Region " Tools methods "
        ''' <summary>
        ''' Handles the control added event of the tools panel.
        ''' </summary>
        ''' <param name="sender">The sender of the event.</param>
        ''' <param name="e">The event data</param>
        Private Sub OnToolAdded(sender As Object, e As ControlEventArgs) Handles m_ToolsPanel.ControlAdded
            ' Each tool gets the same enter and leave handlers, so hovering over a tool keeps the
            ' header highlighted.
            AddHandler e.Control.MouseEnter, AddressOf OnHotTrackMouseEnter
            AddHandler e.Control.MouseLeave, AddressOf OnHotTrackMouseLeave
            RefreshToolsPanelVisibility()
        End Sub

        ''' <summary>
        ''' Handles the control removed event of the tools panel.
        ''' </summary>
        ''' <param name="sender">The sender of the event.</param>
        ''' <param name="e">The event data</param>
        Private Sub OnToolRemoved(sender As Object, e As ControlEventArgs) Handles m_ToolsPanel.ControlRemoved
            ' Detached on removal so a control taken out of the tools no longer drives this
            ' header's color.
            RemoveHandler e.Control.MouseEnter, AddressOf OnHotTrackMouseEnter
            RemoveHandler e.Control.MouseLeave, AddressOf OnHotTrackMouseLeave
            RefreshToolsPanelVisibility()
        End Sub

        ''' <summary>
        ''' Configure the visibility of the tools panel based on the collection.
        ''' </summary>
        Private Sub RefreshToolsPanelVisibility()
            ' Shown only while at least one tool exists, so an empty tools panel takes no width
            ' from the label.
            Me.m_ToolsPanel.Visible = (Me.m_ToolsPanel.Controls.Count <> 0)
        End Sub
#End Region

    End Class

End Namespace
