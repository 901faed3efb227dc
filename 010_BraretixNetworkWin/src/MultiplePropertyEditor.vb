' Edits a bound property by building a tree of editor rows under one scrolling flow panel. Loading
' the value clears the old rows. A property that has children and no aggregated value becomes an
' expandable row whose children are built recursively, and any other property becomes a single
' editor. Top-level rows are kept in m_Editors. Resizing, display mode changes and height queries
' start from that list and pass down the tree. The preferred height is the sum of the rows'
' visible heights.
Imports System.ComponentModel
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties

Public Class MultiplePropertyEditor
    Inherits PropertyEditor
    Private m_Editors As New List(Of PropertyEditorInfo)

    Private WithEvents m_MasterFlowLayoutPanel As FlowLayoutPanel

    Private m_DisplayRootStructureProperty As Boolean = False
    Private m_SinglePropertyPropertyNameOverride As String = String.Empty

    Private m_PropertyEditorCreator As IProperyEditorCreator

    Private Sub MultiplePropertyEditor_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The rows show their own names, so this control hides its own property name and scrolls
        ' when the rows do not fit.
        PropertyNameVisible = False
        ControlContainer.AutoScroll = True
    End Sub

    <Category("Braretix")>
    <Description("Indicates whether the first property will be displayed if it is a structure.")>
    <DefaultValue(False)>
    Public Property DisplayRootStructureProperty As Boolean
        Get
            Return m_DisplayRootStructureProperty
        End Get
        Set(value As Boolean)
            m_DisplayRootStructureProperty = value
        End Set
    End Property
    <Category("Braretix")>
    <Description("The name to display instead of the property name for a single property scenario.")>
    <DefaultValue("")>
    Public Property SinglePropertyPropertyNameOverride As String
        Get
            Return m_SinglePropertyPropertyNameOverride
        End Get
        Set(value As String)
            m_SinglePropertyPropertyNameOverride = value
        End Set
    End Property
    <Browsable(False)>
    Public Overrides ReadOnly Property IsInError As Boolean
        Get
            ' An editor the programmer cannot see never reports an error.
            If ProgrammerVisible = False Then
                Return False
            End If

            Return ObjectBindingHelper.IsChildInError(Me.ControlContainer)
        End Get
    End Property

    Friend ReadOnly Property MasterFlowLayoutPanel As FlowLayoutPanel
        Get
            Return m_MasterFlowLayoutPanel
        End Get
    End Property
    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property PropertyEditorCreator As IProperyEditorCreator
        Get
            Return m_PropertyEditorCreator
        End Get
        Set(value As IProperyEditorCreator)
            m_PropertyEditorCreator = value
        End Set
    End Property

    Protected Overrides Sub LoadPropertyValue()
        If BoundProperty Is Nothing Then
            Exit Sub
        End If

        BuildControlHierarchy()
    End Sub
    Protected Overrides Sub ChangeDisplayMode()
        For Each editor In m_Editors
            editor.ChangeEditorDisplayMode(DisplayMode)
        Next
    End Sub
    Public Overrides Function GetActiveControl() As Control
        Return Me.ControlContainer
    End Function
    ''' <summary>
    ''' Value changes do not rebuild the rows, which are rebuilt only when LoadPropertyValue runs.
    ''' </summary>
    Protected Overrides Sub OnBoundPropertyValueChanged(sender As Object, e As PropertyValueChangedEventArgs)
        'Do nothing
    End Sub
    Private Sub BuildControlHierarchy()
        ' Layout is suspended so that adding many controls does not cause a reflow for each one.
        Braretix.Win.Controls.LayoutLogic.SuspendLayout(Me)
        ' The master panel must exist before any row is built, because top-level rows add their
        ' controls to it.
        CreateMasterFlowLayoutPanel()
        DisposeExistingControls()

        Dim aggregatedProperty = TryCast(BoundProperty, IAggregatedPropertyProvider)
        If TypeOf BoundProperty Is IObjectPropertyContainer AndAlso CType(BoundProperty, IObjectPropertyContainer).HasChildren Then
            ' A root with children and no aggregated value is not shown itself, and its children
            ' become the top-level rows.
            If aggregatedProperty Is Nothing OrElse aggregatedProperty.HasAggregatedProperty = False Then
                For Each childProperty In CType(BoundProperty, IObjectPropertyContainer).Properties
                    m_Editors.Add(BuildEditors(childProperty, Nothing))
                Next
            Else
                m_Editors.Add(BuildEditors(BoundProperty, Nothing))
            End If
        Else
            m_Editors.Add(BuildEditors(BoundProperty, Nothing))
        End If

        Braretix.Win.Controls.LayoutLogic.ResumeLayout(Me)

        ' The override applies only when exactly one top-level row exists and it is a simple
        ' editor, for example a single Boolean property.
        If Not String.IsNullOrEmpty(m_SinglePropertyPropertyNameOverride) AndAlso m_Editors.Count = 1 AndAlso TypeOf m_Editors(0) Is SimplePropertyEditorInfo Then
            Dim editor = CType(m_Editors(0), SimplePropertyEditorInfo)
            editor.PropertyEditor.PropertyName = m_SinglePropertyPropertyNameOverride
        End If
    End Sub
    Private Sub CreateMasterFlowLayoutPanel()
        ' The panel is built once and reused on every rebuild.
        If m_MasterFlowLayoutPanel Is Nothing Then
            m_MasterFlowLayoutPanel = New FlowLayoutPanel()
            m_MasterFlowLayoutPanel.FlowDirection = FlowDirection.TopDown
            m_MasterFlowLayoutPanel.Width = ControlContainer.Width
            m_MasterFlowLayoutPanel.AutoSize = True
            ' The height starts at 0, and AutoSize lets the panel grow with its rows.
            m_MasterFlowLayoutPanel.Height = 0
            m_MasterFlowLayoutPanel.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
            m_MasterFlowLayoutPanel.Margin = New Padding(0)
            ControlContainer.Controls.Add(Me.MasterFlowLayoutPanel)
        End If
    End Sub

    Private Sub DisposeExistingControls()
        ' Removing the controls from the panel takes away the labels, panels and editors of the
        ' top-level rows. The rows are then disposed down the tree and the list is emptied, so the
        ' rebuild starts fresh.
        MasterFlowLayoutPanel.Controls.Clear()
        For Each editor In m_Editors
            editor.Dispose()
        Next
        m_Editors.Clear()
    End Sub
    Private Function BuildEditors(prop As ObjectProperty, parentEditor As ComplexPropertyEditorInfo) As PropertyEditorInfo
        Dim aggregatedProperty = TryCast(prop, IAggregatedPropertyProvider)
        If TypeOf prop Is IObjectPropertyContainer AndAlso CType(prop, IObjectPropertyContainer).HasChildren Then
            ' A property with an aggregated value is treated as a leaf and edited with a single
            ' editor, even when it has children.
            If aggregatedProperty Is Nothing OrElse aggregatedProperty.HasAggregatedProperty = False Then
                Return CreateComplexEditor(prop, parentEditor)
            End If
        End If
        Return CreateSimpleEditor(prop, parentEditor)
    End Function
    Private Function CreateComplexEditor(prop As IObjectPropertyContainer, parentEditor As ComplexPropertyEditorInfo) As ComplexPropertyEditorInfo
        ' The parent is built before its children so that each child finds this row's
        ' ChildrenContainer as its container.
        Dim editor = New ComplexPropertyEditorInfo(Me, parentEditor, CType(prop, ObjectProperty))
        For Each childProperty In CType(prop, IObjectPropertyContainer).Properties
            editor.ChildrenEditors.Add(BuildEditors(childProperty, editor))
        Next
        ' Sizing runs once, after all children are added, so widths pass down to every child.
        editor.UpdateControlSize()
        Return editor
    End Function
    Private Function CreateSimpleEditor(prop As ObjectProperty, parentEditor As ComplexPropertyEditorInfo) As PropertyEditorInfo
        Return New SimplePropertyEditorInfo(Me, parentEditor, prop)
    End Function
    Protected Overrides Sub OnSizeChanged(e As EventArgs)
        MyBase.OnSizeChanged(e)
        ' Field initializers run after the base constructor, so a resize during base construction
        ' would find m_Editors still Nothing.
        If m_Editors IsNot Nothing Then
            For Each editor In m_Editors
                editor.UpdateControlSize()
            Next
        End If
    End Sub
    Public Sub ChangeControlVisibility(control As Control, visible As Boolean)
        Braretix.Win.Controls.LayoutLogic.SuspendLayout(Me.ControlContainer)
        control.Visible = visible
        Braretix.Win.Controls.LayoutLogic.ResumeLayout(Me.ControlContainer)
        ' An explicit layout pass moves the controls below the changed one right away.
        Me.ControlContainer.PerformLayout()
    End Sub
    Public Overrides Function GetPreferredSize(proposedSize As Size) As Size
        ' With no rows, the proposed size is returned unchanged.
        If m_Editors.Count = 0 Then
            Return proposedSize
        Else
            Dim childrenHeight As Integer
            For Each editor In m_Editors
                childrenHeight += editor.GetVisibleHeight
            Next

            ' The current width is kept. As an example, two closed expandable rows give 26 + 26 =
            ' 52, plus the vertical padding.
            Return New Size(Me.Width, childrenHeight + Padding.Vertical)
        End If
    End Function

End Class
