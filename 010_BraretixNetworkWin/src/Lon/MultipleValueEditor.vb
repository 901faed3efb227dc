' Resolves a bound object, optionally through an object query, down to one tree node and builds a
' vertical tree of editors for it. Leaf nodes get a value or bit-field editor; nodes with children
' get a header editor followed by an indented flow panel that holds their children. Loading runs
' from the bound object through the query, the type dispatch and the event hookup to a recursive
' build, then an alignment pass lines up the editor columns using the field-name widths recorded
' during the build. Save and Cancel act on the loaded node or its owning entity, not on the child
' editors one by one.
Imports Braretix.Network.Data.Lon
Imports System.ComponentModel
Imports Braretix.Shared.Tools
Imports Braretix.Shared.Properties


Namespace Lon

Partial Public Class MultipleValueEditor
    Inherits UserControl
    Implements IObjectBindableControl

    ''' <summary>
    ''' Links one editor to its tree node, its parent record, the panel it sits in and, for
    ''' structures, the panel its children go into; SubEditors and FieldNameWidth feed the alignment
    ''' passes.
    ''' </summary>
    Private Class EditorInfo
        Public Editor As IObjectBindableControl
        Public ParentEditor As EditorInfo
        Public ParentContainer As FlowLayoutPanel
        Public ChildrenContainer As FlowLayoutPanel
        Public BoundField As Braretix.Network.Data.Lon.Drf.TreeNodeBase
        Public ReadOnly Property Control() As Control
            Get
                ' Returns Editor as a Control, so this only works when the editor object is also a
                ' Control.
                Return Editor
            End Get
        End Property
        Public SubEditors As List(Of EditorInfo) = New List(Of EditorInfo)
        ''' <summary>
        ''' Label width captured when the editor is created, used by CreateStructureEditor to align
        ''' sibling editors.
        ''' </summary>
        Public FieldNameWidth As Integer

    End Class
#Region "Private Members"

    Private m_ObjectToBind As Object
    ''' <summary>
    ''' With inheritance on and no query, LoadObjectFromQuery loads Nothing even when an object is
    ''' bound.
    ''' </summary>
    Private m_InheritObject As Boolean = True
    ''' <summary>
    ''' Node currently displayed; its ValueChanged is subscribed while it is loaded, and Save and
    ''' Cancel act on it.
    ''' </summary>
    Private m_LoadedField As Braretix.Network.Data.Lon.Drf.TreeNodeBase
    Private m_Loading As Boolean
    Private m_ObjectQuery As String
    Private m_Locked As Boolean

    ''' <summary>
    ''' Top-level records only; nested records live in each record's SubEditors. Cleared on every
    ''' rebuild.
    ''' </summary>
    Private m_Editors As List(Of EditorInfo) = New List(Of EditorInfo)
    Private m_PreferredHeight As Integer

    Private m_MasterFlowLayoutPanel As FlowLayoutPanel

    Private m_DisplayRootStructureNode As Boolean
    Private m_SingleNodeFieldNameOverride As String

    ''' <summary>
    ''' Counts editors at every depth, hidden ones included. A root structure whose header is
    ''' hidden, with one child, gives 2, so the single-node name override is not applied.
    ''' </summary>
    Private m_TotalEditorCount As Integer

    Private m_EditorsSize As Size
    Private m_AllowComboEditing As Boolean

    Private m_ErrorProvider As ErrorProvider
    Private m_ProgrammerVisible As Boolean = True

#End Region

#Region "Constructor"

    Public Sub New()

        InitializeComponent()

    End Sub

    Private Sub MultipleValueEditor_Load(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

#End Region

#Region "Public Methods"

    <Category("Braretix"),
    Description("Indicates the object query to perform from a parent object to obtain the entity object to load. The parent object must be an object like an EntityPanel that distributes an object to its children."),
    DefaultValue("")>
    Public Property ObjectQuery() As String Implements IObjectBindableControl.ObjectQuery
        Get
            Return m_ObjectQuery
        End Get
        Set(ByVal Value As String)
            m_ObjectQuery = Value
        End Set
    End Property

    <Category("Braretix"),
    Description("Indicates whether the control will inherit the bindable object from its parent."),
    DefaultValue(True)>
    Public Property InheritObject() As Boolean Implements IObjectBindableControl.InheritObject
        Get

            Return m_InheritObject

        End Get
        Set(ByVal Value As Boolean)

            m_InheritObject = Value

        End Set
    End Property

    <Browsable(False),
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property ObjectToBind() As Object Implements IObjectBindableControl.ObjectToBind
        Get

            Return m_ObjectToBind

        End Get
        Set(ByVal Value As Object)

            m_ObjectToBind = Value
            ' Setting the object immediately rebuilds every editor.
            LoadObjectFromQuery()

        End Set
    End Property

    <Browsable(False)>
    Public ReadOnly Property IsInError() As Boolean Implements IObjectBindableControl.IsInError
        Get
            ' While the control is not programmer-visible, errors in its children are not
            ' reported.
            If Not ProgrammerVisible Then
                Return False
            End If
            Return ObjectBindingHelper.IsChildInError(Me)
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property PreferredHeight() As Integer
        Get
            Return m_PreferredHeight
        End Get
    End Property

    <Category("Braretix"),
       Description("Indicates whether the first node will be displayed if it is a structure."),
       DefaultValue(False)>
    Public Property DisplayRootStructureNode() As Boolean
        Get
            Return m_DisplayRootStructureNode
        End Get
        Set(ByVal value As Boolean)
            m_DisplayRootStructureNode = value
        End Set
    End Property

    <Category("Braretix"),
       Description("The name to display instead of the field name for a single scenario."),
       DefaultValue("")>
    Public Property SingleNodeFieldNameOverride() As String
        Get
            Return m_SingleNodeFieldNameOverride
        End Get
        Set(ByVal value As String)
            m_SingleNodeFieldNameOverride = value
        End Set
    End Property

    Public Property EditorsSize() As Size
        Get
            Return m_EditorsSize
        End Get
        Set(ByVal value As Size)
            m_EditorsSize = value
        End Set
    End Property

    Public Property AllowComboEditing() As Boolean
        Get
            Return m_AllowComboEditing
        End Get
        Set(ByVal value As Boolean)
            m_AllowComboEditing = value
        End Set
    End Property

    <Browsable(False),
       DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property ErrorProvider() As ErrorProvider Implements IObjectBindableControl.ErrorProvider
        Get
            Return m_ErrorProvider
        End Get
        Set(ByVal value As ErrorProvider)
            m_ErrorProvider = value
        End Set
    End Property

    <Category("Braretix"),
       Description("Set the visibility of the control and turn on or off the error management on the control."),
       DefaultValue(True)>
    Public Property ProgrammerVisible() As Boolean Implements IObjectBindableControl.ProgrammerVisible
        Get
            Return m_ProgrammerVisible
        End Get
        Set(ByVal value As Boolean)
            m_ProgrammerVisible = value
            ' Unlike SetProgrammerVisible, this setter always changes Visible as well.
            Me.Visible = value
        End Set
    End Property

#End Region


#Region "Private Methods"
    Private Sub LoadObjectFromQuery()

        Dim objectToLoad As Object

        ' With an object and a query, the query result is loaded; without a query and with
        ' inheritance off, the object itself is loaded; otherwise Nothing is loaded. For example,
        ' InheritObject True and an empty query ignore the bound object.
        If m_ObjectToBind IsNot Nothing AndAlso Not String.IsNullOrEmpty(m_ObjectQuery) Then
            objectToLoad = ObjectTools.GetObjectFromQuery(m_ObjectToBind, m_ObjectQuery)
        ElseIf Not m_InheritObject Then
            objectToLoad = m_ObjectToBind
        Else
            objectToLoad = Nothing
        End If

        LoadObject(objectToLoad)

    End Sub

    Private Sub LoadObject(ByVal obj As Object)

        ' An entity is shown through its root field node. A tree node is shown as is, Nothing
        ' clears the loaded field, and any other type raises ArgumentException.
        If TypeOf obj Is Braretix.Network.Data.Lon.DataEntity Then
            LoadField(CType(obj, DataEntity).RootFieldNode)
        ElseIf TypeOf obj Is Braretix.Network.Data.Lon.Drf.TreeNodeBase Then
            LoadField(CType(obj, Braretix.Network.Data.Lon.Drf.TreeNodeBase))
        ElseIf obj Is Nothing Then
            LoadField(Nothing)
        Else
            Throw New ArgumentException("The type """ & obj.GetType.ToString & """ is not supported.", "obj")
        End If

    End Sub

    Private Sub LoadField(ByVal field As Braretix.Network.Data.Lon.Drf.TreeNodeBase)

        ' Unhook the previous node before swapping, so it no longer calls into this control.
        ' DirectCast throws if the node is not an ObjectProperty.
        If m_LoadedField IsNot Nothing Then
            RemoveHandler DirectCast(m_LoadedField, Braretix.Shared.Properties.ObjectProperty).ValueChanged, AddressOf OnFieldChanged
        End If

        m_LoadedField = field

        If m_LoadedField IsNot Nothing Then
            AddHandler DirectCast(m_LoadedField, Braretix.Shared.Properties.ObjectProperty).ValueChanged, AddressOf OnFieldChanged
        End If

        BuildEditors(m_LoadedField)

    End Sub

    Private Sub BuildEditors(ByVal field As Braretix.Network.Data.Lon.Drf.TreeNodeBase)

        ' A null field returns before the old editors are cleared, so they stay on screen while
        ' m_LoadedField is already Nothing.
        If field Is Nothing Then
            Exit Sub
        End If

        ' Layout is suspended for the whole rebuild so that panels are not laid out once per added
        ' editor.
        Me.SuspendLayout()

        If m_MasterFlowLayoutPanel IsNot Nothing Then
            m_MasterFlowLayoutPanel.Dispose()
        End If

        ' The count must be reset here, because the single-node override below depends on it
        ' covering only this build.
        Me.Controls.Clear()
        m_Editors.Clear()
        m_TotalEditorCount = 0

        If m_MasterFlowLayoutPanel IsNot Nothing Then
            m_MasterFlowLayoutPanel.Dispose()
        End If

        ' Top-down, auto-sized panel at the control's width; every top-level editor is added to
        ' it.
        m_MasterFlowLayoutPanel = New FlowLayoutPanel()
        m_MasterFlowLayoutPanel.FlowDirection = FlowDirection.TopDown
        m_MasterFlowLayoutPanel.Width = Me.Width
        m_MasterFlowLayoutPanel.AutoSize = True
        m_MasterFlowLayoutPanel.Margin = New Padding(0, 3, 0, 0)
        Me.Controls.Add(m_MasterFlowLayoutPanel)

        BuildEditors(m_LoadedField, Nothing)

        ' Column alignment runs only after the whole tree exists, so it can compare all siblings.
        SetEditorPosition(m_Editors)

        Me.ResumeLayout()

        'compute preferred size
        If m_Editors.Count() > 0 Then
            m_PreferredHeight = m_MasterFlowLayoutPanel.PreferredSize.Height

            ' The override applies only when the whole tree produced exactly one editor. After
            ' renaming, EditorLeft is set to the new label width plus 4 so the input clears the
            ' label.
            If m_TotalEditorCount = 1 AndAlso Not String.IsNullOrEmpty(m_SingleNodeFieldNameOverride) _
                AndAlso TypeOf (m_Editors.Item(0).Editor) Is ValueEditor Then

                CType(m_Editors.Item(0).Editor, ValueEditor).FieldName = m_SingleNodeFieldNameOverride
                CType(m_Editors.Item(0).Editor, ValueEditor).EditorLeft = CType(m_Editors.Item(0).Editor, ValueEditor).FieldNameWidth + 4

            ElseIf m_TotalEditorCount = 1 AndAlso Not String.IsNullOrEmpty(m_SingleNodeFieldNameOverride) _
                AndAlso TypeOf (m_Editors.Item(0).Editor) Is BitFieldEditor Then

                CType(m_Editors.Item(0).Editor, BitFieldEditor).FieldName = m_SingleNodeFieldNameOverride

            End If

        Else
            ' With no top-level editors, the empty panel is removed and the preferred height
            ' becomes 0.
            Me.Controls.Remove(m_MasterFlowLayoutPanel)
            m_PreferredHeight = 0
        End If

    End Sub

    ''' <summary>
    ''' Recursive step: nodes with children become structure editors, and leaves become single
    ''' editors. Leaves are first placed at their own label width plus 8; the parent's or the global
    ''' alignment pass later overrides this.
    ''' </summary>
    Private Function BuildEditors(ByVal field As Braretix.Network.Data.Lon.Drf.TreeNodeBase, ByVal parentEditor As EditorInfo) As EditorInfo

        If field Is Nothing Then
            Return Nothing
        End If

        If field.HasChildren Then
            Return CreateStructureEditor(field, parentEditor)
        Else
            'create editor
            Dim ei As EditorInfo = CreateEditor(field, parentEditor)

            'set the editor field name and position
            If TypeOf (ei.Control) Is BitFieldEditor Then
                CType(ei.Control, BitFieldEditor).EditorLeft = ei.FieldNameWidth + 8
            ElseIf TypeOf (ei.Control) Is ValueEditor Then
                CType(ei.Control, ValueEditor).EditorLeft = ei.FieldNameWidth + 8
            End If

            Return ei
        End If

    End Function

    ''' <summary>
    ''' In each list, ValueEditors are aligned to the widest ValueEditor label plus 4; bit-field
    ''' editors are skipped. For labels of 60 and 95, both get EditorLeft 99. Runs after
    ''' CreateStructureEditor, so value editors end at +4 while bit-field editors keep the +8 set
    ''' there.
    ''' </summary>
    Private Sub SetEditorPosition(ByVal currentEditorList As List(Of EditorInfo))
        Dim maxFieldNameWidth As Integer
        Dim ei As EditorInfo

        For Each ei In currentEditorList
            If TypeOf (ei.Editor) Is ValueEditor AndAlso CType(ei.Editor, ValueEditor).FieldNameWidth > maxFieldNameWidth Then
                maxFieldNameWidth = CType(ei.Editor, ValueEditor).FieldNameWidth
            End If
        Next

        For Each ei In currentEditorList
            If TypeOf (ei.Editor) Is ValueEditor Then
                CType(ei.Editor, ValueEditor).EditorLeft = maxFieldNameWidth + 4
            End If
        Next

        For Each ei In currentEditorList
            SetEditorPosition(ei.SubEditors)
        Next

    End Sub

    ''' <summary>
    ''' The header editor is added first and its child panel second, in the same parent container,
    ''' so the children appear directly below the header.
    ''' </summary>
    Private Function CreateStructureEditor(ByVal field As Braretix.Network.Data.Lon.Drf.TreeNodeBase, ByVal parentEditor As EditorInfo) As EditorInfo

        'create the editor
        Dim ei As EditorInfo = CreateEditor(field, parentEditor)

        ei.ChildrenContainer = New FlowLayoutPanel()
        ei.ChildrenContainer.FlowDirection = FlowDirection.TopDown
        ei.ChildrenContainer.AutoSize = True
        ei.ChildrenContainer.Margin = New Padding(0)
        ei.ParentContainer.Controls.Add(ei.ChildrenContainer)
        ei.ChildrenContainer.Width = Me.Width

        ' The root structure's header is hidden unless DisplayRootStructureNode is set, and then
        ' its children get no extra indent. Otherwise children are indented 16 beyond the parent
        ' container's left padding: a parent padding of 16 gives 32.
        If parentEditor Is Nothing AndAlso Not m_DisplayRootStructureNode Then
            ei.Control.Visible = False
        Else
            ei.ChildrenContainer.Padding = New Padding(ei.ParentContainer.Padding.Left + 16, 0, 0, 0)
        End If

        Dim maxFieldNameWidth As Integer

        For Each subField As Braretix.Network.Data.Lon.Drf.TreeNodeBase In field.Nodes

            Dim subEditor As EditorInfo = BuildEditors(subField, ei)

            'keep current MAX field name width 
            If subEditor.FieldNameWidth > maxFieldNameWidth Then
                maxFieldNameWidth = subEditor.FieldNameWidth
            End If
        Next

        ' Only direct children are aligned here; deeper levels were aligned when their own
        ' structure editor was built.
        For Each se As EditorInfo In ei.SubEditors

            'set the editor field name and position
            If TypeOf (se.Control) Is BitFieldEditor Then
                CType(se.Control, BitFieldEditor).EditorLeft = maxFieldNameWidth + 8
            ElseIf TypeOf (se.Control) Is ValueEditor Then
                CType(se.Control, ValueEditor).EditorLeft = maxFieldNameWidth + 8
            End If

        Next

        Return ei

    End Function

    ''' <summary>
    ''' The record is registered first, in m_Editors at top level or in the parent's SubEditors.
    ''' Then a BitFieldEditor is chosen for bit-field nodes and a ValueEditor for every other node.
    ''' </summary>
    Private Function CreateEditor(ByVal field As Braretix.Network.Data.Lon.Drf.TreeNodeBase, ByVal parentEditor As EditorInfo) As EditorInfo

        Dim ei As New EditorInfo()

        ei.ParentEditor = parentEditor

        If parentEditor Is Nothing Then
            m_Editors.Add(ei)
            ei.ParentContainer = m_MasterFlowLayoutPanel
        Else
            ei.ParentContainer = parentEditor.ChildrenContainer
            parentEditor.SubEditors.Add(ei)
        End If

        If TypeOf (field) Is Braretix.Network.Data.Lon.Drf.BitFieldTreeNode Then

            Dim bfe As New BitFieldEditor()
            bfe.EditorStyle = BitFieldEditorStyle.RadioButtonHorizontal
            ei.Editor = bfe
            ' The label width is captured after the name with its colon has been assigned.
            bfe.FieldName = field.Name & ":"
            ei.FieldNameWidth = bfe.FieldNameWidth
            bfe.Width = 300

        Else

            Dim ve As New ValueEditor()
            ei.Editor = ve
            ve.AllowComboEditing = m_AllowComboEditing
            ve.FieldName = field.Name & ":"
            ve.EditorSize = m_EditorsSize
            ' The range is shown only for scalar nodes, and units only when the node defines them.
            ve.RangeVisible = TypeOf (field) Is Braretix.Network.Data.Lon.Drf.ScalarTreeNode
            ve.UnitsVisible = Not String.IsNullOrEmpty(field.Units)
            ve.Width = Me.Width
            ei.FieldNameWidth = ve.FieldNameWidth

        End If

        ' Each child editor is handed its node directly instead of inheriting one. Binding happens
        ' after the control is placed in its container.
        ei.Editor.InheritObject = False
        ei.Control.Margin = New Padding(0, 3, 0, 0)
        ei.ParentContainer.Controls.Add(ei.Control)
        ei.Editor.ObjectToBind = field
        m_TotalEditorCount += 1

        Return ei

    End Function

    Private Sub OnFieldChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' A node owned by an entity saves through the entity so that all attributes are saved
    ''' together; a free-standing node saves itself as an ObjectProperty.
    ''' </summary>
    Public Sub Save() Implements IObjectBindableControl.Save

        If m_LoadedField IsNot Nothing Then
            If m_LoadedField.OwnerEntity IsNot Nothing Then
                'save the entity to save all attributes properly
                m_LoadedField.OwnerEntity.Save()
            Else
                DirectCast(m_LoadedField, Braretix.Shared.Properties.ObjectProperty).Save()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Only the loaded node is cancelled; the editors are not rebuilt here.
    ''' </summary>
    Public Sub Cancel() Implements IObjectBindableControl.Cancel

        If m_LoadedField IsNot Nothing Then
            m_LoadedField.Cancel()
        End If

    End Sub

    ''' <summary>
    ''' Re-evaluates the query against the stored object and rebuilds every editor.
    ''' </summary>
    Public Sub RefreshValue() Implements IObjectBindableControl.RefreshValue
        'reload the object from the query
        LoadObjectFromQuery()
    End Sub

    ''' <summary>
    ''' Lets callers switch error reporting without touching Visible when modifyControlVisibility is
    ''' False.
    ''' </summary>
    Public Sub SetProgrammerVisible(ByVal visible As Boolean, ByVal modifyControlVisibility As Boolean) Implements IObjectBindableControl.SetProgrammerVisible
        m_ProgrammerVisible = visible
        If modifyControlVisibility Then
            Me.Visible = visible
        End If
    End Sub


#End Region

End Class
End Namespace
