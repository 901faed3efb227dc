' A component that turns a host control into a step-by-step wizard. It docks a title bar, a
' left-hand map, a page area and a Back/Next/Cancel bar into ParentControl. Pages are appended in
' order, and each page's control and map label share its index. GotoPage asks the page being left
' for consent, skips pages that cannot be shown, moves the map marker and displays the new page.
' After every change AjustButtons enables Back and Next and labels Cancel as Finish, and clicking
' Cancel consults the page, calls Finish and may raise AfterClose.
Imports System.ComponentModel

Namespace Wizard

    Partial Public Class WizardManager
        Inherits Component

#Region "Constants"

        ''' <summary>
        ''' Pixel gap between the three buttons and between Cancel and the right edge of the bar;
        ''' also the initial padding of the pages panel.
        ''' </summary>
        Const ButtonsSpacing As Integer = 8
        ''' <summary>
        ''' The value the designer treats as default for PagesPadding; it equals ButtonsSpacing, so
        ''' the padding set at initialization is not serialized.
        ''' </summary>
        Const DefaultPagesPadding As Integer = 8

#End Region

#Region "Fields"

        ''' <summary>
        ''' Pages in wizard order; m_MapLabels holds each page's map label at the same index, and
        ''' AddPage and RemovePage keep both lists in step.
        ''' </summary>
        Private m_Pages As List(Of IWizardPage)
        ''' <summary>
        ''' Returned by Pages, so callers cannot add or remove pages through it.
        ''' </summary>
        Private m_ExposedPages As ObjectModel.ReadOnlyCollection(Of IWizardPage)
        ''' <summary>
        ''' Index in m_Pages of the displayed page, or -1 when there is no active page; code checks
        ''' for -1 before indexing.
        ''' </summary>
        Private m_ActivePageIndex As Integer
        Private m_ParentControl As Control
        Private m_PagesPanel As Panel
        Private m_ButtonsBar As Panel
        Private m_SeparatorPanel As Panel
        Private WithEvents m_PreviousButton As Button
        Private WithEvents m_NextButton As Button
        Private WithEvents m_CancelButton As Button
        Private WithEvents m_TitleBarPanel As Panel
        Private m_MapPanel As Panel
        Private m_MapLayout As TableLayoutPanel
        Private m_MapCurrentPageImage As PictureBox
        Private m_MapLabels As List(Of Label)
        Private m_MapSeparatorPanel As Panel
        Private m_MapForeColor As Color

        Private m_TitleLabel As Label
        Private m_RightLogoImage As PictureBox
        ''' <summary>
        ''' Multiplies the image width and height independently; (1, 1) is treated as the default.
        ''' </summary>
        Private m_RightImageScalingFactor As SizeF
        Private m_PageDescriptionLabel As Label
        Private m_PageImage As PictureBox

        ''' <summary>
        ''' One object shared between pages through SetData and GetData; the manager itself never
        ''' inspects it.
        ''' </summary>
        Private m_Data As Object

        ''' <summary>
        ''' Set by Finish; once true, Cancel is labelled Finish and a click closes without asking
        ''' the page.
        ''' </summary>
        Private m_WizardIsStopped As Boolean

        ''' <summary>
        ''' Title bar background; when m_SecondTitleColor is Color.Empty the bar is filled solid
        ''' with this color, otherwise with a gradient from it to the second color.
        ''' </summary>
        Private m_FirstTitleColor As Color
        Private m_SecondTitleColor As Color
        Private m_TitleGradientDirection As Drawing2D.LinearGradientMode

        Private m_RaiseCloseEventOnCancel As Boolean

#End Region

#Region "Events"

        ''' <summary>
        ''' Raised by the Cancel/Finish click after the page allows it, and only while
        ''' RaiseCloseEventOnCancel is true.
        ''' </summary>
        Public Event AfterClose(ByVal sender As Object, ByVal e As EventArgs)

#End Region

#Region "Properties"

        <Browsable(False)>
        Public ReadOnly Property Pages() As ObjectModel.ReadOnlyCollection(Of IWizardPage)
            Get
                Return m_ExposedPages
            End Get
        End Property

        <Description("The control in which the WizardManager will display its pages."), _
        DefaultValue(GetType(Control), Nothing), _
        Category("Braretix")>
        Public Property ParentControl() As Control
            Get
                Return Me.m_ParentControl
            End Get
            Set(ByVal value As Control)
                ' SetParentControl moves the four panels off the old host and onto the new one;
                ' assigning Nothing only detaches them.
                Me.SetParentControl(value)
            End Set
        End Property

        <DefaultValue("Wizard Manager"), _
        Description("The title of the Wizard. This title will be displayed on the top of the control owning the WizardManager."), _
        Category("Braretix")>
        Public Property Title() As String
            Get
                Return m_TitleLabel.Text
            End Get
            Set(ByVal value As String)
                m_TitleLabel.Text = value
            End Set
        End Property

        <Description("The font of the title."), _
        Category("Braretix")>
        Public Property TitleFont() As Font
            Get
                Return m_TitleLabel.Font
            End Get
            Set(ByVal value As Font)
                m_TitleLabel.Font = value
            End Set
        End Property

        <Description("The color of the title."), _
        Category("Braretix")>
        Public Property TitleColor() As Color
            Get
                Return m_TitleLabel.ForeColor
            End Get
            Set(ByVal value As Color)
                m_TitleLabel.ForeColor = value
            End Set
        End Property

        <Description("The color of the page description."), _
        Category("Braretix")>
        Public Property PageDescriptionColor() As Color
            Get
                Return m_PageDescriptionLabel.ForeColor
            End Get
            Set(ByVal value As Color)
                m_PageDescriptionLabel.ForeColor = value
            End Set
        End Property

        <Description("Whether the Back, Next and Cancel buttons are drawn flat."), _
        Category("Braretix"), _
        DefaultValue(False)>
        Public Property UseFlatMode() As Boolean
            Get
                ' Only the Cancel button is read; the setter keeps all three buttons in the same
                ' style.
                Return m_CancelButton.FlatStyle = FlatStyle.Flat
            End Get
            Set(ByVal value As Boolean)
                Dim style As FlatStyle = If(value, FlatStyle.Flat, FlatStyle.Standard)
                m_PreviousButton.FlatStyle = style
                m_NextButton.FlatStyle = style
                m_CancelButton.FlatStyle = style
            End Set
        End Property


        <Description("The image that will be displayed on top right corner."), _
        Category("Braretix"), _
        DefaultValue(GetType(Image), Nothing)>
        Public Property RightImage() As Image
            Get
                Return m_RightLogoImage.Image
            End Get
            Set(ByVal value As Image)
                m_RightLogoImage.Image = value
                ' Resizes and repositions the picture box for the new image, or hides it when the
                ' value is Nothing.
                Me.AjustRightImage()
            End Set
        End Property

        <Description("The image that will be displayed as the background of the wizard map."), _
        Category("Braretix"), _
        DefaultValue(GetType(Image), Nothing)>
        Public Property MapBackgroundImage() As Image
            Get
                Return Me.m_MapPanel.BackgroundImage
            End Get
            Set(ByVal value As Image)
                Me.m_MapPanel.BackgroundImage = value
            End Set
        End Property

        <Description("The fore color of the map text."), _
        Category("Braretix"), _
        DefaultValue(GetType(Color), "Black")>
        Public Property MapForeColor() As Color
            Get
                Return Me.m_MapForeColor
            End Get
            Set(ByVal value As Color)
                ' Labels created later by AddPage pick up this field; the loop below recolors the
                ' labels that already exist.
                Me.m_MapForeColor = value

                Dim lbl As Label
                'Make sure labels will be refreshed properly.'
                For Each lbl In Me.m_MapLabels
                    lbl.ForeColor = Me.m_MapForeColor
                Next

            End Set
        End Property

        <Category("Braretix"), _
        Description("The scaling factor to apply to the right image.")>
        Public Property RightImageScalingFactor() As SizeF
            Get
                Return m_RightImageScalingFactor
            End Get
            Set(ByVal value As SizeF)
                m_RightImageScalingFactor = value
                ' Applies the new factor to the current image immediately.
                Me.AjustRightImage()
            End Set
        End Property

        <Browsable(False)>
        Public ReadOnly Property Stopped() As Boolean
            Get
                Return m_WizardIsStopped
            End Get
        End Property

        <DefaultValue(True), _
         Category("Braretix"), _
         Description("Specifies whether the WizardManager will display the installation map on the left side.")>
        Public Property ShowMap() As Boolean
            Get
                Return m_MapPanel.Visible
            End Get
            Set(ByVal value As Boolean)
                ' Hides the whole docked map panel; a hidden docked control takes no space, so the
                ' pages panel grows into its width.
                m_MapPanel.Visible = value
            End Set
        End Property

        <Description("Specifies the number of pixels between the WizardManager parent control edges and pages edges."), _
        Category("Braretix")>
        Public Property PagesPadding() As Padding
            Get
                Return m_PagesPanel.Padding
            End Get
            Set(ByVal value As Padding)
                ' Space between the page area's edges and the docked page controls; the designer
                ' keeps it only when it is not 8 on every side.
                m_PagesPanel.Padding = value
            End Set
        End Property

        <Description("The background color of the title bar."), _
        DefaultValue(GetType(Color), "White"), _
        Category("Braretix")>
        Public Property FirstTitleColor() As Color
            Get
                Return m_FirstTitleColor
            End Get
            Set(ByVal value As Color)
                m_FirstTitleColor = value
                ' Refresh repaints at once, so m_TitleBarPanel_Paint draws with the new color.
                m_TitleBarPanel.Refresh()
            End Set
        End Property

        <Description("The second background color of the title bar, used to create a gradient."), _
        Category("Braretix"), _
        DefaultValue(GetType(Color), "Empty")>
        Public Property SecondTitleColor() As Color
            Get
                Return m_SecondTitleColor
            End Get
            Set(ByVal value As Color)
                m_SecondTitleColor = value
                m_TitleBarPanel.Refresh()
            End Set
        End Property

        <Description("The direction of the gradient in the title bar."), _
        Category("Braretix"), _
        DefaultValue(GetType(Drawing2D.LinearGradientMode), "Vertical")>
        Public Property TitleGradientDirection() As Drawing2D.LinearGradientMode
            Get
                Return m_TitleGradientDirection
            End Get
            Set(ByVal value As Drawing2D.LinearGradientMode)
                m_TitleGradientDirection = value
                m_TitleBarPanel.Refresh()
            End Set
        End Property

        <DefaultValue(True), _
         Description("Specifies whether to raise the AfterClose event when the Cancel button has been pressed."), _
         Category("Braretix")>
        Public Property RaiseCloseEventOnCancel() As Boolean
            Get
                Return m_RaiseCloseEventOnCancel
            End Get
            Set(ByVal value As Boolean)
                m_RaiseCloseEventOnCancel = value
            End Set
        End Property

#End Region

#Region "Constructors"

        Public Sub New()
            Me.New(Nothing)
        End Sub

#End Region

#Region "Methods"

#Region "Set Up"

        Private Sub InitializeComponents()

            'Set here the docking style of internal panels.
            Me.m_PagesPanel.Dock = DockStyle.Fill
            Me.m_SeparatorPanel.Dock = DockStyle.Top
            Me.m_ButtonsBar.Dock = DockStyle.Bottom
            Me.m_PagesPanel.Padding = New Padding(ButtonsSpacing)

            Me.m_ButtonsBar.Controls.Add(Me.m_SeparatorPanel)

            Me.m_SeparatorPanel.Height = 4
            Me.m_SeparatorPanel.BorderStyle = BorderStyle.Fixed3D
            Me.m_ButtonsBar.Height = 43

            'Initialize the 3 buttons
            Me.m_PreviousButton.Text = "< Back"
            Me.m_NextButton.Text = "Next >"
            Me.m_CancelButton.Text = "Cancel"

            Me.m_PreviousButton.Anchor = AnchorStyles.Top Or AnchorStyles.Right
            Me.m_NextButton.Anchor = Me.m_PreviousButton.Anchor
            Me.m_CancelButton.Anchor = Me.m_PreviousButton.Anchor

            'Position the buttons
            Me.m_CancelButton.Left = Me.m_ButtonsBar.Width - ButtonsSpacing - Me.m_CancelButton.Width
            Me.m_NextButton.Left = Me.m_CancelButton.Left - ButtonsSpacing - Me.m_NextButton.Width
            Me.m_PreviousButton.Left = Me.m_NextButton.Left - ButtonsSpacing - Me.m_PreviousButton.Width

            Me.m_PreviousButton.Top = (Me.m_ButtonsBar.Height - Me.m_SeparatorPanel.Height - Me.m_PreviousButton.Height) / 2 + Me.m_SeparatorPanel.Bottom
            Me.m_NextButton.Top = Me.m_PreviousButton.Top
            Me.m_CancelButton.Top = Me.m_PreviousButton.Top

            Me.m_PreviousButton.TabIndex = 0
            Me.m_NextButton.TabIndex = 1
            Me.m_CancelButton.TabIndex = 2

            Me.m_PreviousButton.Enabled = False
            Me.m_NextButton.Enabled = False

            'Add the buttons to the bar
            Me.m_ButtonsBar.Controls.Add(Me.m_PreviousButton)
            Me.m_ButtonsBar.Controls.Add(Me.m_NextButton)
            Me.m_ButtonsBar.Controls.Add(Me.m_CancelButton)

            'Setup the title bar
            Me.m_TitleBarPanel.Height = 62
            Me.m_TitleBarPanel.Dock = DockStyle.Top
            Me.m_TitleBarPanel.BackColor = Color.White
            Me.m_TitleBarPanel.BorderStyle = BorderStyle.FixedSingle

            Me.m_TitleLabel.Text = "Wizard Manager"
            Me.m_TitleLabel.Font = New Font("Verdana", 14, FontStyle.Bold)
            Me.m_TitleLabel.Left = 12
            Me.m_TitleLabel.Top = (Me.m_TitleBarPanel.Height - Me.m_TitleLabel.Height) / 2 - 8
            Me.m_TitleLabel.AutoSize = True
            Me.m_TitleLabel.BackColor = Color.Transparent

            Me.m_PageDescriptionLabel.Text = String.Empty
            Me.m_PageDescriptionLabel.Top = Me.m_TitleLabel.Bottom
            Me.m_PageDescriptionLabel.Left = Me.m_TitleLabel.Left + 4
            Me.m_PageDescriptionLabel.Font = New Font("Verdana", 8)
            Me.m_PageDescriptionLabel.AutoSize = True
            Me.m_PageDescriptionLabel.BackColor = Color.Transparent

            'Setup the image to show on left.'
            Me.m_PageImage.SizeMode = PictureBoxSizeMode.AutoSize
            Me.m_PageImage.Visible = False

            Me.m_RightLogoImage.Anchor = AnchorStyles.Right
            Me.m_RightLogoImage.Left = Me.m_TitleBarPanel.Width - Me.m_RightLogoImage.Width - 12
            Me.m_RightLogoImage.Top = (Me.m_TitleBarPanel.Height - Me.m_RightLogoImage.Height) / 2
            Me.m_RightLogoImage.SizeMode = PictureBoxSizeMode.StretchImage
            Me.m_RightLogoImage.Visible = False

            'Setup the map pannel'

            'Set the image for the current page.'
            Me.m_MapCurrentPageImage.Image = Runtime.ResourceAccessManager.GetResourceImage("WizardManager_CurrentPageInMap")
            Me.m_MapCurrentPageImage.SizeMode = PictureBoxSizeMode.CenterImage
            Me.m_MapCurrentPageImage.Dock = DockStyle.Fill

            'Setup the vertical separator in the map.'
            Me.m_MapSeparatorPanel.Width = 1
            Me.m_MapSeparatorPanel.BorderStyle = BorderStyle.FixedSingle
            Me.m_MapSeparatorPanel.Dock = DockStyle.Right

            'Setup the table layout containing the map.'
            Me.m_MapLayout.ColumnCount = 2
            Me.m_MapLayout.RowCount = 1
            Me.m_MapLayout.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
            Me.m_MapLayout.Location = New Point(3, 18)
            Me.m_MapLayout.Width = 140

            'Set the the column style of the Image Column.'
            Me.m_MapLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 16))
            Me.m_MapLayout.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))

            Me.m_MapLayout.Controls.Add(Me.m_MapCurrentPageImage, 0, 0)
            Me.m_MapLayout.BackColor = Color.Transparent

            'Setup the map panel'
            Me.m_MapPanel.Font = New Font("Verdana", 8)
            Me.m_MapPanel.Width = 150
            Me.m_MapPanel.AutoScroll = True
            Me.m_MapPanel.Dock = DockStyle.Left
            Me.m_MapPanel.BackColor = Color.White
            Me.m_MapPanel.Controls.Add(Me.m_MapSeparatorPanel)
            Me.m_MapPanel.Controls.Add(Me.m_MapLayout)

            'Add controls to the title bar.'
            Me.m_TitleBarPanel.Controls.Add(Me.m_RightLogoImage)
            Me.m_TitleBarPanel.Controls.Add(Me.m_TitleLabel)
            Me.m_TitleBarPanel.Controls.Add(Me.m_PageDescriptionLabel)
            Me.m_TitleBarPanel.Controls.Add(Me.m_PageImage)

        End Sub

        Private Sub SetParentControl(ByVal parentControl As Control)

            ' Removes the panels from the previous host first, so nothing of the wizard stays on
            ' it.
            If Me.m_ParentControl IsNot Nothing Then
                Me.m_ParentControl.Controls.Remove(Me.m_TitleBarPanel)
                Me.m_ParentControl.Controls.Remove(Me.m_PagesPanel)
                Me.m_ParentControl.Controls.Remove(Me.m_ButtonsBar)
                Me.m_ParentControl.Controls.Remove(Me.m_MapPanel)
            End If

            Me.m_ParentControl = parentControl

            If Me.m_ParentControl IsNot Nothing Then

                Me.m_ParentControl.Controls.Add(Me.m_TitleBarPanel)
                Me.m_ParentControl.Controls.Add(Me.m_PagesPanel)
                Me.m_ParentControl.Controls.Add(Me.m_ButtonsBar)
                Me.m_ParentControl.Controls.Add(Me.m_MapPanel)

                ' Each SendToBack moves a panel to the end of the Controls collection, leaving the
                ' order pages, map, buttons, title. Docking is laid out from the back, so the
                ' title and button bars take the full width first. The map then docks left between
                ' them, and the pages panel fills the rest.
                Me.m_MapPanel.SendToBack()
                Me.m_ButtonsBar.SendToBack()
                Me.m_TitleBarPanel.SendToBack()

                Dim ParentForm As Form = TryCast(Me.m_ParentControl, Form)

            End If

        End Sub

        ''' <summary>
        ''' Detaches from the host before disposing, so the host keeps no disposed children.
        ''' Disposing a panel also disposes the controls inside it, including the buttons and the
        ''' page controls.
        ''' </summary>
        Private Sub WizardManager_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
            Me.SetParentControl(Nothing)

            Me.m_TitleBarPanel.Dispose()
            Me.m_PagesPanel.Dispose()
            Me.m_ButtonsBar.Dispose()
            Me.m_MapPanel.Dispose()

        End Sub

#End Region

#Region "Adding / Removing pages"

        ''' <summary>
        ''' Appends page as the last step: its control is docked, hidden and placed in the page
        ''' area, and its map label goes on a new row. Only the first page added to a wizard with no
        ''' active page is displayed at once. That page is skipped if it cannot be shown and nothing
        ''' follows it. Later additions change only the button states.
        ''' </summary>
        Public Sub AddPage(ByVal page As IWizardPage)

            ' Links the page back to this manager so it can call into it.
            page.Wizard = Me
            page.ControlToDisplay.Dock = DockStyle.Fill

            Me.m_Pages.Add(page)
            Me.m_PagesPanel.Controls.Add(page.ControlToDisplay)

            'In all cases, the page should be hidden
            page.ControlToDisplay.Visible = False

            'Add a row in the map layout
            Me.m_MapLayout.RowCount = Me.m_Pages.Count
            ' Every row is 100 percent, so rows share the layout height equally; at 40 pixels per
            ' page, 3 pages give a 120-pixel layout of 40-pixel rows.
            Me.m_MapLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
            Me.m_MapLayout.Height = Me.m_Pages.Count * 40

            Dim Lbl As New Label
            Lbl.Text = page.MapDescription
            Lbl.Dock = DockStyle.Fill
            Lbl.AutoSize = False
            Lbl.TextAlign = ContentAlignment.MiddleLeft
            Lbl.ForeColor = Me.m_MapForeColor

            ' Column 1 holds the labels; column 0 is reserved for the current-page marker.
            Me.m_MapLayout.Controls.Add(Lbl, 1, Me.m_Pages.Count - 1)
            ' A page that cannot currently be shown gets a disabled label; UpdateMap recomputes
            ' this on each page change.
            Lbl.Enabled = page.CanBeShown

            Me.m_MapLabels.Add(Lbl)

            ' Both conditions are evaluated (And, not AndAlso); GotoNext from -1 targets page 0.
            If Me.m_Pages.Count = 1 And Me.m_ActivePageIndex = -1 Then
                Me.GotoNext()
            End If

            Me.AjustButtons()

        End Sub

        Public Sub RemovePage(ByVal page As IWizardPage)
            Dim Index As Integer = Me.m_Pages.IndexOf(page)
            ' These run even for a page not in the list, so it is unlinked and its control removed
            ' before the -1 check returns.
            page.Wizard = Nothing
            Me.m_Pages.Remove(page)
            Me.m_PagesPanel.Controls.Remove(page.ControlToDisplay)

            If Index = -1 Then
                Return
            End If

            ' Drops the page's map label and moves the following labels up one row.
            Me.m_MapLabels(Index).Dispose()
            Me.m_MapLabels.RemoveAt(Index)
            For I As Integer = Index To Me.m_MapLabels.Count - 1
                Me.m_MapLayout.SetRow(Me.m_MapLabels(I), I)
            Next
            ' Every row style is 100 percent, so dropping the last one is the same as dropping the
            ' removed page's row.
            Me.m_MapLayout.RowStyles.RemoveAt(Me.m_MapLayout.RowStyles.Count - 1)
            ' At least one row remains because the current-page marker stays in row 0 even with no
            ' pages.
            Me.m_MapLayout.RowCount = Math.Max(Me.m_Pages.Count, 1)
            Me.m_MapLayout.Height = Me.m_Pages.Count * 40

            ' Example: with pages A, B, C and C active (2), removing A shifts C to index 1, and
            ' the index and marker follow it.
            If Index < Me.m_ActivePageIndex Then
                Me.m_ActivePageIndex -= 1
                Me.m_MapLayout.SetRow(Me.m_MapCurrentPageImage, Me.m_ActivePageIndex)
            ElseIf Index = Me.m_ActivePageIndex Then
                ' Clearing the index makes GotoPage treat this as a move from no page: direction
                ' Forward, and no page is asked CanChangePage. The target is the page now at the
                ' same index, or the new last page when the last one was removed. With no pages
                ' left, GotoPage(-1) returns and no page is active.
                Me.m_ActivePageIndex = -1
                Me.m_MapLayout.SetRow(Me.m_MapCurrentPageImage, 0)
                Me.GotoPage(Math.Min(Index, Me.m_Pages.Count - 1))
            End If

            Me.AjustButtons()
        End Sub

#End Region

#Region "Data Management"

        ''' <summary>
        ''' Replaces any previous value; T only types the parameter, and the value is stored as
        ''' Object.
        ''' </summary>
        Public Sub SetData(Of T)(ByVal data As T)
            Me.m_Data = data
        End Sub

        Public Function GetData(Of T)() As T
            ' Casts the stored object to the requested type, so a type mismatch surfaces here
            ' rather than in SetData.
            Return CType(Me.m_Data, T)

        End Function

#End Region

#Region "Page Navigation"

        Public Sub GotoNext()
            ' From -1 this targets the first page; beyond the last page GotoPage just returns.
            Me.GotoPage(Me.m_ActivePageIndex + 1)
        End Sub

        Public Sub GotoPrevious()
            Me.GotoPage(Me.m_ActivePageIndex - 1)
        End Sub

        Public Sub GotoPage(ByVal page As IWizardPage)
            Me.GotoPage(Me.m_Pages.IndexOf(page))
        End Sub

        ''' <summary>
        ''' Moves to pageIndex, as long as the page being left allows it. A hidden target is skipped
        ''' by continuing in the same direction.
        ''' </summary>
        Public Sub GotoPage(ByVal pageIndex As Integer)

            ' Out-of-range indexes are ignored, including -1 from IndexOf for a page not in the
            ' wizard.
            If pageIndex < 0 Or pageIndex >= Me.m_Pages.Count Then
                Return
            End If

            Dim Direction As PageChangeDirection

            ' Equal indexes count as Forward, so reselecting the current page is handled as a
            ' forward move.
            If pageIndex < Me.m_ActivePageIndex Then
                Direction = PageChangeDirection.Backward
            Else
                Direction = PageChangeDirection.Forward
            End If

            ' A hidden target with no showable page beyond it leaves the current page in place.
            Dim CurrentIndex As Integer = Me.m_ActivePageIndex
            ' IsOnePageShowable scans from m_ActivePageIndex, so the target is put there for the
            ' check and restored before anything else reads it. Example: 4 pages, page 1 active,
            ' page 2 hidden, GotoNext; the scan after 2 finds page 3 showable, so the move
            ' proceeds.
            Me.m_ActivePageIndex = pageIndex
            Dim CanReach As Boolean = Me.m_Pages(pageIndex).CanBeShown OrElse Me.IsOnePageShowable(Direction)
            Me.m_ActivePageIndex = CurrentIndex
            If Not CanReach Then
                Return
            End If

            Dim PreviousPage As IWizardPage = Nothing

            If Me.m_ActivePageIndex > -1 Then
                PreviousPage = Me.m_Pages(Me.m_ActivePageIndex)

            End If

            ' The page being left can veto the move; with no active page nothing is asked.
            If PreviousPage Is Nothing OrElse PreviousPage.CanChangePage(Direction) Then

                If PreviousPage IsNot Nothing Then
                    Me.m_MapLabels(Me.m_ActivePageIndex).Font = New Font(Me.m_MapLabels(Me.m_ActivePageIndex).Font, FontStyle.Regular)
                End If

                Me.m_ActivePageIndex = pageIndex

                ' Skipping recurses from the hidden page, which is then the page being left, so
                ' its CanChangePage is asked too. In the example above, pages 1 and 2 must both
                ' allow the change before page 3 is displayed.
                If Not Me.m_Pages(Me.m_ActivePageIndex).CanBeShown Then
                    If Direction = PageChangeDirection.Backward Then
                        Me.GotoPrevious()
                    Else
                        Me.GotoNext()
                    End If
                Else
                    Me.AjustButtons()
                    ' Moves the arrow image to the new page's row in column 0 of the map.
                    Me.m_MapLayout.SetRow(Me.m_MapCurrentPageImage, Me.m_ActivePageIndex)
                    Me.m_MapLabels(Me.m_ActivePageIndex).Font = New Font(Me.m_MapLabels(Me.m_ActivePageIndex).Font, FontStyle.Bold)
                    Me.UpdateMap()
                    ' The previous page's control is not hidden here; DisplayCurrentPage brings
                    ' the new one to the front over it.
                    Me.DisplayCurrentPage()
                End If
            End If

        End Sub

        Public Sub GotoFirstPage()
            Me.GotoPage(0)
        End Sub

        Public Sub GotoLastPage()
            ' With no pages this is GotoPage(-1), which does nothing.
            Me.GotoPage(Me.m_Pages.Count - 1)
        End Sub

#End Region

        ''' <summary>
        ''' Scans from the page next to the active one toward the first page (Backward) or the last
        ''' page (Forward). It reports whether any page on the way can be shown. At the ends the
        ''' loop runs zero times, so the result is False. That covers active 0 going Backward (-1 to
        ''' 0, step -1), the last index going Forward, and -1 going Backward (start -2).
        ''' </summary>
        Private Function IsOnePageShowable(ByVal [direction] As PageChangeDirection) As Boolean
            Dim StepValue As Integer = CInt(IIf(direction = PageChangeDirection.Backward, -1, 1))
            Dim Limit As Integer = CInt(IIf(direction = PageChangeDirection.Backward, 0, Me.m_Pages.Count - 1))

            For I As Integer = Me.m_ActivePageIndex + StepValue To Limit Step StepValue
                If Me.m_Pages(I).CanBeShown Then
                    Return True
                End If
            Next

            Return False

        End Function

        ''' <summary>
        ''' Fills the title bar from the page's description and image first, then shows the page
        ''' control and calls the page's ShowPage.
        ''' </summary>
        Private Sub DisplayCurrentPage()

            Dim CurrentPage As IWizardPage = Me.m_Pages(Me.m_ActivePageIndex)
            Me.m_PageDescriptionLabel.Text = CurrentPage.PageDescription
            Me.m_PageImage.Image = CurrentPage.PageImage
            Me.PositionTitleControls()

            CurrentPage.ControlToDisplay.BringToFront()
            CurrentPage.ControlToDisplay.Visible = True
            CurrentPage.ShowPage()

        End Sub

        ''' <summary>
        ''' Without an image, the title is centered vertically, alone or together with a 4-pixel gap
        ''' and the description. The description then sits 12 pixels in under the title. With an
        ''' image, the title-plus-image block is centered, the image is 16 pixels in under the
        ''' title, and the description is centered beside it.
        ''' </summary>
        Private Sub PositionTitleControls()

            If Me.m_PageImage.Image Is Nothing Then
                If Me.m_PageDescriptionLabel.Text = String.Empty Then
                    Me.m_TitleLabel.Top = (Me.m_TitleBarPanel.Height - Me.m_TitleLabel.Height) / 2
                Else
                    Me.m_TitleLabel.Top = (Me.m_TitleBarPanel.Height - (Me.m_TitleLabel.Height + Me.m_PageDescriptionLabel.Height + 4)) / 2
                End If

                Me.m_PageImage.Visible = False
                Me.m_PageDescriptionLabel.Top = Me.m_TitleLabel.Bottom + 4
                Me.m_PageDescriptionLabel.Left = Me.m_TitleLabel.Left + 12
            Else
                Me.m_TitleLabel.Top = (Me.m_TitleBarPanel.Height - (Me.m_TitleLabel.Height + Me.m_PageImage.Height + 4)) / 2
                Me.m_PageImage.Top = Me.m_TitleLabel.Bottom + 4
                Me.m_PageImage.Left = Me.m_TitleLabel.Left + 16
                Me.m_PageDescriptionLabel.Top = (Me.m_PageImage.Height - Me.m_PageDescriptionLabel.Height) / 2 + Me.m_PageImage.Top
                Me.m_PageDescriptionLabel.Left = Me.m_PageImage.Right + 4
                Me.m_PageImage.Visible = True
            End If

        End Sub

        ''' <summary>
        ''' Back and Next are enabled only if a showable page lies that way, so hidden pages at
        ''' either end leave the button disabled. Cancel reads Finish once the wizard is stopped or
        ''' nothing showable lies ahead, for example on the last showable page.
        ''' </summary>
        Private Sub AjustButtons()

            Me.m_PreviousButton.Enabled = Me.IsOnePageShowable(PageChangeDirection.Backward)
            Me.m_NextButton.Enabled = Me.IsOnePageShowable(PageChangeDirection.Forward)

            If Me.m_WizardIsStopped Or Not Me.IsOnePageShowable(PageChangeDirection.Forward) Then
                Me.m_CancelButton.Text = "Finish"
            Else
                Me.m_CancelButton.Text = "Cancel"
            End If

        End Sub

        Private Sub m_CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_CancelButton.Click

            Dim CanCancel As Boolean
            ' Remembered so that Finish runs only if CanCancel left the active page unchanged; a
            ' page that navigates inside CanCancel is not finished.
            Dim PreviousPage As Integer = Me.m_ActivePageIndex

            ' A stopped wizard, or one without an active page, closes without consulting any page.
            If Me.m_WizardIsStopped Then
                CanCancel = True
            Else
                If Not Me.m_ActivePageIndex = -1 Then
                    CanCancel = Me.m_Pages(Me.m_ActivePageIndex).CanCancel()
                Else
                    CanCancel = True
                End If
            End If

            If Not CanCancel Then
                Return
            End If

            If PreviousPage = Me.m_ActivePageIndex Then
                Me.Finish()
            End If

            ' Fires after Finish, also when the Finish button of an already stopped wizard is
            ' clicked.
            If Me.m_RaiseCloseEventOnCancel Then
                RaiseEvent AfterClose(Me, EventArgs.Empty)
            End If

        End Sub

        Private Sub m_NextButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_NextButton.Click
            Me.GotoNext()
        End Sub

        Private Sub m_PreviousButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_PreviousButton.Click
            Me.GotoPrevious()
        End Sub

        ''' <summary>
        ''' Disables the named buttons and enables every other button, whether or not a page lies in
        ''' that direction; Block(Next) disables Next but enables Back and Cancel. The next
        ''' AjustButtons call resets Back and Next, but not Cancel.
        ''' </summary>
        Public Sub BlockControlButtons(ByVal buttons As ControlButtons)
            Me.m_PreviousButton.Enabled = Not ((buttons And ControlButtons.Previous) = ControlButtons.Previous)
            Me.m_NextButton.Enabled = Not ((buttons And ControlButtons.Next) = ControlButtons.Next)
            Me.m_CancelButton.Enabled = Not ((buttons And ControlButtons.Cancel) = ControlButtons.Cancel)
        End Sub

        ''' <summary>
        ''' The opposite mapping: named buttons are enabled and all others disabled, so Unblock(Next
        ''' Or Cancel) leaves Back disabled until AjustButtons runs.
        ''' </summary>
        Public Sub UnblockControlButtons(ByVal buttons As ControlButtons)
            Me.m_PreviousButton.Enabled = (buttons And ControlButtons.Previous) = ControlButtons.Previous
            Me.m_NextButton.Enabled = (buttons And ControlButtons.Next) = ControlButtons.Next
            Me.m_CancelButton.Enabled = (buttons And ControlButtons.Cancel) = ControlButtons.Cancel
        End Sub

        Public Sub Cancel()
            ' Goes through the Click handler, so CanCancel, Finish and AfterClose apply exactly as
            ' for a user click.
            Me.m_CancelButton.PerformClick()
        End Sub

        Public Sub Finish()

            ' Cancel is relabelled Finish, and later Cancel clicks skip the page's CanCancel.
            Me.m_WizardIsStopped = True
            Me.AjustButtons()

        End Sub

        Public Sub UpdateMap()
            Dim I As Integer

            For I = 0 To Me.m_Pages.Count - 1
                ' Relies on label i belonging to page i; each label's state follows its page's
                ' CanBeShown at the time of the call.
                Me.m_MapLabels(I).Enabled = Me.m_Pages(I).CanBeShown
            Next

        End Sub

#Region "SetButFocus"

        ''' <summary>
        ''' Only a single flag matches a case; combined values such as All, or None, focus nothing.
        ''' </summary>
        Public Sub SetButtonFocus(ByVal button As ControlButtons)
            Select Case button
                Case ControlButtons.Cancel
                    Me.m_CancelButton.Focus()
                Case ControlButtons.Next
                    Me.m_NextButton.Focus()
                Case ControlButtons.Previous
                    Me.m_PreviousButton.Focus()
            End Select
        End Sub

#End Region

#Region "Private Methods"

        ''' <summary>
        ''' Example with a 62-pixel title bar: a 100x40 image at factor (0.5, 0.5) becomes 50x20. It
        ''' is placed 12 pixels from the right edge, and Top is (62 - 20) / 2 = 21. Without an image
        ''' the box is only hidden.
        ''' </summary>
        Private Sub AjustRightImage()
            If Me.m_RightLogoImage.Image IsNot Nothing Then
                Me.m_RightLogoImage.Width = Me.m_RightLogoImage.Image.Width * Me.m_RightImageScalingFactor.Width
                Me.m_RightLogoImage.Height = Me.m_RightLogoImage.Image.Height * Me.m_RightImageScalingFactor.Height
                Me.m_RightLogoImage.Left = Me.m_TitleBarPanel.Width - Me.m_RightLogoImage.Width - 12
                Me.m_RightLogoImage.Top = (Me.m_TitleBarPanel.Height - Me.m_RightLogoImage.Height) / 2
            End If

            Me.m_RightLogoImage.Visible = Me.m_RightLogoImage.Image IsNot Nothing

        End Sub

#End Region

#Region "Serialization Methods"

        Private Function ShouldSerializeRightImageScalingFactor() As Boolean
            ' Following the designer's ShouldSerialize convention, the factor is written to code
            ' only when it differs from (1, 1).
            Return Not (Me.m_RightImageScalingFactor.Width = 1 AndAlso Me.m_RightImageScalingFactor.Height = 1)
        End Function

        Private Sub ResetRightImageScalingFactor()
            Me.RightImageScalingFactor() = New SizeF(1.0F, 1.0F)
        End Sub

        Private Function ShouldSerializePagesPadding() As Boolean
            ' Padding.All is -1 when the sides differ, so uneven padding is always serialized.
            Return Me.m_PagesPanel.Padding.All <> DefaultPagesPadding
        End Function

        Private Sub ResetPagesPadding()
            ' Used by the designer's Reset command to restore 8 pixels on every side.
            Me.m_PagesPanel.Padding = New Padding(DefaultPagesPadding)
        End Sub

#End Region

        ''' <summary>
        ''' The gradient is built over the whole client rectangle so partial repaints match the rest
        ''' of the bar, while only the invalidated clip area is filled.
        ''' </summary>
        Private Sub m_TitleBarPanel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles m_TitleBarPanel.Paint

            Dim Brush As Brush
            If Me.m_SecondTitleColor = Color.Empty Then
                Brush = New SolidBrush(Me.m_FirstTitleColor)
            Else
                Brush = New Drawing2D.LinearGradientBrush(Me.m_TitleBarPanel.ClientRectangle, Me.m_FirstTitleColor, Me.m_SecondTitleColor, Me.m_TitleGradientDirection)
            End If

            e.Graphics.FillRectangle(Brush, e.ClipRectangle)
            Brush.Dispose()

        End Sub

#End Region

    End Class

End Namespace
