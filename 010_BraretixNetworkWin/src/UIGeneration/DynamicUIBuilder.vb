' Generates a property-editing UI inside a target control from the groups of an object-property
' container. BuildUI first records the scroll position and the focused property, then disposes the
' old content. It then adds a scrolling one-column root table with one row per group; each row is
' built by a PropertyContainerUIBuilder and optionally wrapped by a UIGroupStyler. Editors are
' requested through CreateEditor, which uses EditorCreator and marks the editor for the previously
' focused property, so focus is restored after layout resumes. The scroll position is restored
' only when PreserveTargetControlScrollPosition is set.
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Braretix.Win.Controls

Namespace UIGeneration
Public Class DynamicUIBuilder

    Private m_GroupingStyler As UIGroupStyler
    Private m_PropertyContainerBuilder As PropertyContainerUIBuilder = New TablePropertyContainerUIBuilder
    Private m_ContainersToExclude As New List(Of IObjectPropertyContainer)
    Private m_RootControlBackColor As Color

    ''' <summary>
    ''' Set before a rebuild and compared by reference in CreateEditor, so focus is restored only
    ''' when the rebuild receives the same ObjectProperty instance.
    ''' </summary>
    Private m_LastPropertyFocused As ObjectProperty
    Private m_ControlToFocusWhenDone As Control

    Private m_EditorCreator As IProperyEditorCreator = New GeneralPropertyEditorCreator
    Private m_PreserveTargetControlScrollPosition As Boolean
    ''' <summary>
    ''' Holds the value that AutoScrollPosition reports, which is zero or negative;
    ''' FinalizeTargetControl negates it back.
    ''' </summary>
    Private m_PreviousTargetControlScrollPosition As Point

#Region " Properties... "


    Property GroupingStyler As UIGroupStyler
        Get
            Return m_GroupingStyler
        End Get
        Set(value As UIGroupStyler)
            m_GroupingStyler = value
        End Set
    End Property

    Property PropertyContainerBuilder As PropertyContainerUIBuilder
        Get
            Return m_PropertyContainerBuilder
        End Get
        Set(value As PropertyContainerUIBuilder)
            m_PropertyContainerBuilder = value
        End Set
    End Property

    ReadOnly Property ContainersToExclude As List(Of IObjectPropertyContainer)
        Get
            Return m_ContainersToExclude
        End Get
    End Property

    Property RootControlBackColor As Color
        Get
            Return m_RootControlBackColor
        End Get
        Set(value As Color)
            m_RootControlBackColor = value
        End Set
    End Property

    Property EditorCreator As IProperyEditorCreator
        Get
            Return m_EditorCreator
        End Get
        Set(value As IProperyEditorCreator)
            m_EditorCreator = value
        End Set
    End Property


    Public Property PreserveTargetControlScrollPosition As Boolean
        Get
            Return m_PreserveTargetControlScrollPosition
        End Get
        Set(value As Boolean)
            m_PreserveTargetControlScrollPosition = value
        End Set
    End Property

    Private m_PersistentStateStore As ObjectStateStore

    Public Property PersistentStateStore As ObjectStateStore
        Get
            ' Created on first read, so readers never get Nothing. PropertyContainerDynamicUI
            ' replaces it with the tree manager's store.
            If m_PersistentStateStore Is Nothing Then
                m_PersistentStateStore = New ObjectStateStore
            End If
            Return m_PersistentStateStore
        End Get
        Set(value As ObjectStateStore)
            m_PersistentStateStore = value
        End Set
    End Property

#End Region

#Region " Methods... "


    Public Sub BuildUI(ByVal targetControl As Control, ByVal propertyContainer As IObjectPropertyContainer)
        BuildUI(targetControl, ObjectPropertyContainerHelper.GetPropertyGroups(propertyContainer))
    End Sub

    Public Sub BuildUI(ByVal targetControl As Control, ByVal propertyGroups As PropertyGroupCollection)
        ' Layout stays suspended for the whole rebuild, and the Finally block resumes it even if a
        ' group fails to build. Focus is set only after layout resumes.
        LayoutLogic.SuspendLayout(targetControl)
        Try
            'first, prepare the target control and create a root container..
            InitializeTargetControl(targetControl)
            Dim root = CreateRootContainer(targetControl)

            For Each grp In propertyGroups
                CreatePropertyEditorsForGroup(root, grp)
            Next
            FinalizeTargetControl(targetControl)

        Finally
            LayoutLogic.ResumeLayout(targetControl)

            'make sure we focus back the right control..
            If m_ControlToFocusWhenDone IsNot Nothing Then
                m_ControlToFocusWhenDone.Focus()
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Remembers the scroll position and the property whose editor has the focus, then disposes
    ''' the UI built before.
    ''' </summary>
    Private Sub InitializeTargetControl(ByVal targetControl As Control)
        m_ControlToFocusWhenDone = Nothing
        m_LastPropertyFocused = Nothing

        ' The scroll position is read only when the first child is scrollable; otherwise the value
        ' from an earlier build is kept.
        If targetControl.Controls.Count > 0 AndAlso TypeOf targetControl.Controls(0) Is ScrollableControl Then
            m_PreviousTargetControlScrollPosition = CType(targetControl.Controls(0), ScrollableControl).AutoScrollPosition
        End If

        Dim focusedEditor As PropertyEditor = FindFocusedEditor(targetControl)
        If focusedEditor IsNot Nothing Then
            m_LastPropertyFocused = focusedEditor.BoundProperty
        End If

        ' The children are copied to a list first because disposing a WinForms control removes it
        ' from its parent's Controls collection, which would otherwise change during the loop.
        For Each oldControl As Control In targetControl.Controls.Cast(Of Control)().ToList()
            oldControl.Dispose()
        Next
        targetControl.Controls.Clear()
    End Sub

    ''' <summary>
    ''' Follows the one branch that contains the focus and returns the outermost PropertyEditor on
    ''' it, so a focused editor nested inside a composite editor yields the composite. Returns
    ''' Nothing when no child has the focus.
    ''' </summary>
    Private Shared Function FindFocusedEditor(ByVal parent As Control) As PropertyEditor
        For Each child As Control In parent.Controls
            If child.ContainsFocus Then
                If TypeOf child Is PropertyEditor Then Return CType(child, PropertyEditor)
                Return FindFocusedEditor(child)
            End If
        Next
        Return Nothing
    End Function

    Private Sub FinalizeTargetControl(ByVal targetControl As Control)
        ' After BuildUI, the root table from CreateRootContainer is the target's only child, which
        ' is what makes this cast hold.
        If PreserveTargetControlScrollPosition AndAlso targetControl.Controls.Count > 0 Then
            Dim root = CType(targetControl.Controls(0), ScrollableControl)
            ' AutoScrollPosition reads back negative but must be set with positive values. For
            ' example, a panel scrolled down 120 pixels reported (0, -120), and (0, 120) is
            ' assigned here.
            Dim newPoint As New Point(0 - m_PreviousTargetControlScrollPosition.X, 0 - m_PreviousTargetControlScrollPosition.Y)
            root.AutoScrollPosition = newPoint
        End If
    End Sub

    Private Function CreateRootContainer(ByVal targetControl As Control) As TableLayoutPanel
        Dim tbl As New TablePanel
        With tbl
            .ColumnCount = 1
            .AutoScroll = True
            .BackColor = Me.RootControlBackColor
            .Dock = DockStyle.Fill
            ' Rows start at zero and one is added for each group in CreatePropertyEditorsForGroup.
            .RowCount = 0
            .Padding = New Windows.Forms.Padding(8, 8, 8, 0)
            .RowStyles.Add(New RowStyle(SizeType.AutoSize))
        End With
        targetControl.Controls.Add(tbl)
        Return tbl
    End Function

    Private Sub CreatePropertyEditorsForGroup(ByVal rootContainer As TableLayoutPanel, ByVal group As PropertyGroup)
        Dim bld As PropertyContainerUIBuilder
        ' A Nothing builder falls back to a fresh table builder instead of failing.
        If PropertyContainerBuilder Is Nothing Then
            bld = New TablePropertyContainerUIBuilder
        Else
            bld = PropertyContainerBuilder
        End If
        Dim uiPropertyContainer = bld.BuildPropertyContainer(Me, group, 0)
        ' A group that yields no container adds no row.
        If uiPropertyContainer IsNot Nothing Then
            If GroupingStyler IsNot Nothing Then
                uiPropertyContainer = GroupingStyler.StyleGroup(Me, uiPropertyContainer, group)
            End If
            ' Rows are appended in order: with two groups already placed, RowCount goes from 2 to
            ' 3 and the new container lands in row 2.
            rootContainer.RowCount += 1
            rootContainer.Controls.Add(uiPropertyContainer)
            rootContainer.SetRow(uiPropertyContainer, rootContainer.RowCount - 1)
        End If
    End Sub

    Public Function CreateEditor(ByVal prop As ObjectProperty) As PropertyEditor
        ' EditorCreator must not be set to Nothing (a GeneralPropertyEditorCreator by default). The editor for the last
        ' focused property is remembered so BuildUI can refocus it.
        Dim ed = EditorCreator.CreatePropertyEditor(prop)
        If ed IsNot Nothing AndAlso prop Is m_LastPropertyFocused Then
            m_ControlToFocusWhenDone = ed
        End If

        Return ed
    End Function

#End Region


End Class
End Namespace
