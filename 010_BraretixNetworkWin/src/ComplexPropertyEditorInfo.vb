' Shows a nested property as a clickable label followed by an indented panel that holds the
' editors of its child properties, and toggles that panel open or closed when the label is
' pressed. The label and panel are placed in the parent's container when this object is built. The
' owning editor then builds the child editors, which place themselves in ChildrenContainer.
' Clicking and hovering together choose the arrow image. Width, display mode and disposal are
' passed down to every child editor, so a whole subtree follows a single call.
Imports Braretix.Shared.Properties

Public Class ComplexPropertyEditorInfo
    Inherits PropertyEditorInfo
    Private WithEvents m_ExpandLabel As Label
    Private m_ChildrenContainer As FlowLayoutPanel
    Private m_ChildrenEditors As New List(Of PropertyEditorInfo)
    Private m_LabelHovered As Boolean

    Private Sub ExpandLabel_MouseDown(sender As Object, e As EventArgs) Handles m_ExpandLabel.MouseDown
        ' The owner suspends and resumes layout around the change and reflows its container, so
        ' the rows below move up or down.
        Owner.ChangeControlVisibility(ChildrenContainer, Not ChildrenContainer.Visible)
        m_ExpandLabel.Focus()
        ' Visibility has just flipped, so the arrow is refreshed to point down when open and right
        ' when closed.
        SetLabelImage()
    End Sub
    Private Sub ExpandLabel_MouseEnter(sender As Object, e As EventArgs) Handles m_ExpandLabel.MouseEnter
        m_ExpandLabel.ForeColor = SystemColors.HotTrack
        m_LabelHovered = True
        SetLabelImage()
    End Sub
    Private Sub ExpandLabel_MouseLeave(sender As Object, e As EventArgs) Handles m_ExpandLabel.MouseLeave
        m_ExpandLabel.ForeColor = SystemColors.WindowText
        m_LabelHovered = False
        SetLabelImage()
    End Sub
    ''' <summary>
    ''' Four images come from two flags: open and hovered gives DownArrowBlue, and closed and not
    ''' hovered gives RightArrowBlack.
    ''' </summary>
    Private Sub SetLabelImage()
        If ChildrenContainer.Visible Then
            If m_LabelHovered Then
                m_ExpandLabel.Image = Runtime.ResourceImageManager.GetResourceImage("DownArrowBlue")
            Else
                m_ExpandLabel.Image = Runtime.ResourceImageManager.GetResourceImage("DownArrowBlack")
            End If
        Else
            If m_LabelHovered Then
                m_ExpandLabel.Image = Runtime.ResourceImageManager.GetResourceImage("RightArrowBlue")
            Else
                m_ExpandLabel.Image = Runtime.ResourceImageManager.GetResourceImage("RightArrowBlack")
            End If
        End If
    End Sub
    Public Overrides Sub Dispose()
        ' Disposal goes down the tree, and simple editors dispose their own PropertyEditor.
        For Each editor In ChildrenEditors
            editor.Dispose()
        Next
    End Sub
    Public Overrides Sub ChangeEditorDisplayMode(mode As PropertyEditorDisplayMode)
        For Each editor In ChildrenEditors
            editor.ChangeEditorDisplayMode(mode)
        Next
    End Sub
    Public Overrides Sub UpdateControlSize()
        ' The panel is widened first because each child sizes itself from ParentControlContainer,
        ' which for a child is this panel.
        ChildrenContainer.Width = ParentControlContainer.Width
        For Each editor In ChildrenEditors
            editor.UpdateControlSize()
        Next
    End Sub
    ''' <summary>
    ''' A Nothing label means the constructor has not finished, so the editor takes no room yet.
    ''' </summary>
    Public Overrides Function GetVisibleHeight() As Integer
        If m_ExpandLabel Is Nothing Then
            Return 0
        End If

        If m_ChildrenContainer.Visible = False Then
            ' When closed, only the label row counts: 23 for the height plus 3 for the bottom
            ' margin gives 26.
            Return m_ExpandLabel.Height + m_ExpandLabel.Margin.Bottom
        Else
            Return m_ChildrenContainer.Height + m_ExpandLabel.Height + m_ExpandLabel.Margin.Bottom
        End If
    End Function
    Public Overrides Function GetPreferredHeight() As Integer
        If m_ExpandLabel Is Nothing Then
            Return 0
        End If

        ' Unlike the visible height, this adds the panel height even when the panel is closed, and
        ' it leaves out the label margin.
        Return m_ChildrenContainer.Height + m_ExpandLabel.Height
    End Function
    Public ReadOnly Property ChildrenEditors As List(Of PropertyEditorInfo)
        Get
            Return m_ChildrenEditors
        End Get
    End Property
    Public ReadOnly Property ChildrenContainer As FlowLayoutPanel
        Get
            Return m_ChildrenContainer
        End Get
    End Property
    Public Sub New(owner As MultiplePropertyEditor, parentEditorInfo As ComplexPropertyEditorInfo, boundProperty As ObjectProperty)
        MyBase.New(owner, parentEditorInfo, boundProperty)

        'Create the label.
        m_ExpandLabel = New Label()
        m_ExpandLabel.TextAlign = ContentAlignment.MiddleLeft
        m_ExpandLabel.AutoSize = False
        ' The leading spaces keep the text clear of the arrow image, which is aligned to the left.
        m_ExpandLabel.Text = "    " + CType(BoundProperty, ObjectMember).Name
        m_ExpandLabel.Height = 23
        ' AutoSize is off, so the width is fixed once from the text set above.
        m_ExpandLabel.Width = m_ExpandLabel.PreferredWidth
        m_ExpandLabel.Margin = New Padding(0, 0, 0, 3)
        m_ExpandLabel.Image = Runtime.ResourceImageManager.GetResourceImage("RightArrowBlack")
        m_ExpandLabel.ImageAlign = ContentAlignment.MiddleLeft
        m_ExpandLabel.Cursor = Cursors.Hand
        ' The label is added before the panel, so in the top-down flow the panel appears under its
        ' label.
        ParentControlContainer.Controls.Add(m_ExpandLabel)

        'Build the flow layout panel that will contain the child elements.
        m_ChildrenContainer = New FlowLayoutPanel()
        m_ChildrenContainer.AutoSize = True
        m_ChildrenContainer.FlowDirection = FlowDirection.TopDown
        ' The 30-pixel left margin indents each nesting level further.
        m_ChildrenContainer.Margin = New Padding(30, 0, 0, 0)
        ParentControlContainer.Controls.Add(m_ChildrenContainer)

        'Set the visibility.
        m_ChildrenContainer.Visible = False
    End Sub
End Class
