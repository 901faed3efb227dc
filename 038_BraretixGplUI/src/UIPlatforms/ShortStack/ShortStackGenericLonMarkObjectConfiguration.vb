' Builds the settings form for one LonMark object of a generic ShortStack resource. On load it
' gets the property groups for LonMarkObjectId and adds a group box holding a multi-property
' editor for each group to a flow panel. It then shrinks the form to fit the groups, up to
' MaximumHeight, renames editors bound to tree nodes from the groups' name mapping, and picks a
' help context from the object id. LonMarkObjectId must be set before the form loads, because the
' layout, the help lookup and the title logic all read it.
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model.Shapes.Blocks.ShortStack
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Win.Controls
Imports Braretix.Network.Win
Imports Braretix.Shared.Properties

Namespace UIPlatforms.ShortStack
Public Class ShortStackGenericLonMarkObjectConfiguration
    Inherits ShortStackResourceConfiguration

#Region " PROTECTED CONSTANTS "
    ''' <summary>
    ''' This is the height of one line, used both to size each group box and to decide whether the
    ''' panel will scroll.
    ''' </summary>
    Protected Const LineHeight As Integer = 28
    Protected Const RightDistance As Integer = 14
    ''' <summary>
    ''' This is the wider right margin, used when the content overflows so the vertical scroll bar
    ''' does not cover the group boxes.
    ''' </summary>
    Protected Const RightDistanceWithScroll As Integer = 32
    Protected Const MaximumHeight As Integer = 550
#End Region

#Region " PRIVATE VARIABLES "
    Private _LonMarkObjectId As Integer
#End Region

#Region " PUBLIC PROPERTIES "
    Public Property LonMarkObjectId() As Integer
        Get
            Return _LonMarkObjectId
        End Get
        Set(ByVal value As Integer)
            _LonMarkObjectId = value
        End Set
    End Property
#End Region

#Region " PRIVATE METHODS - CONFIGURATION CONTROLS "
    Private Sub ShortStackLonMarkObjectConfiguration_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Nothing is built in the designer, where no resource or application is present.
        If Not DesignMode Then
            HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath()

            LoadControls()
        End If
    End Sub

    Private Sub LoadControls()

        ' Layout stays suspended while group boxes are added, and is resumed at the end of this
        ' method.
        LayoutLogic.SuspendLayout(ObjectFlowLayoutPanel1)

        Dim configurationGroups As ConfigurationPropertyGroups = DirectCast(MyBase.Resource, ShortStackGenericLonMarkObjectResource).GetConfigurationGroups(LonMarkObjectId)

        ' This holds the largest bottom edge of any group box, and it is used later to fit the
        ' form's height.
        Dim maxLocation As Integer = 0

        ' Get the right Margin
        Dim groupX As Integer = 0

        ' Check if the panel needs a scroll bar, change right margin
        If (configurationGroups.GetItemsCount() + configurationGroups.Items.Count) * LineHeight > MaximumHeight Then
            ' The count is the items plus one caption line per group. For example, 3 groups with
            ' 17 items give 20 × 28 = 560, which is over 550, so the 32-pixel margin is used.
            groupX = RightDistanceWithScroll
        Else
            groupX = RightDistance
        End If

        For Each group As ConfigurationPropertyGroupInfo In configurationGroups.Items

            ' The largest bottom edge sets the form's height. With a panel 400 pixels tall and
            ' groups ending at 300, a form 600 pixels tall becomes 600 − 100 + 10 = 510, and the
            ' height is capped at 550.
            maxLocation = Math.Max(maxLocation, CreateGroup(group, groupX))

        Next

        ' Resize Form
        Me.Size = New Size(Me.Width, Math.Min(MaximumHeight, Me.Height - (ObjectFlowLayoutPanel1.Height - maxLocation) + 10))

        ' This runs after every group exists, because the editors to rename sit inside the group
        ' controls built above.
        UpdateObjectNames(ObjectFlowLayoutPanel1.Controls, configurationGroups.NameMapping)

        LayoutLogic.ResumeLayout(ObjectFlowLayoutPanel1)
        SetHelpContextId(LonMarkObjectId)
    End Sub

    ''' <summary>
    ''' The method goes down into child controls only when a control is not a tree-bound editor.
    ''' Editors whose node has no entry in the mapping keep the name they already have.
    ''' </summary>
    Private Sub UpdateObjectNames(ByVal items As Control.ControlCollection, ByVal dic As Dictionary(Of TreeNodeBase, String))
        For Each item As Control In items
            If TypeOf item Is PropertyEditor AndAlso TypeOf (DirectCast(item, PropertyEditor)).BoundProperty Is TreeNodeBase Then
                Dim editor As PropertyEditor = DirectCast(item, PropertyEditor)

                Dim treeNode As TreeNodeBase = DirectCast(editor.BoundProperty, TreeNodeBase)
                If dic.ContainsKey(treeNode) Then editor.PropertyName = dic(treeNode)
            ElseIf item.Controls.Count > 0 Then
                UpdateObjectNames(item.Controls, dic)
            End If
        Next
    End Sub


    ''' <summary>
    ''' The box height is (ItemFieldsCount + 1) × LineHeight, where the extra line is for the
    ''' caption. For example, 4 fields give 140. The method returns the box's bottom edge.
    ''' </summary>
    Private Function CreateGroup(ByVal groupInfo As ConfigurationPropertyGroupInfo, ByVal right As Integer) As Integer
        'Create groupbox
        Dim groupBox As ObjectGroupBox = New ObjectGroupBox()

        ' Create Property Editor
        Dim multiPropertyEditor As MultiplePropertyEditor = New MultiplePropertyEditor()
        multiPropertyEditor.PropertyName = groupInfo.DisplayName

        'Set size and content of box
        groupBox.Size = New Size(Me.ObjectFlowLayoutPanel1.Width - right, (groupInfo.ItemFieldsCount + 1) * LineHeight)
        groupBox.Controls.Add(multiPropertyEditor)

        ' Setup multipro placement
        multiPropertyEditor.Size = New Size(groupBox.Size.Width - RightDistance, groupBox.Size.Height - 26)
        ' The editor sits 9 pixels in and 21 pixels down, and is 14 pixels narrower and 26 pixels
        ' shorter than the box. The anchors keep it stretched when the box is resized.
        multiPropertyEditor.Location = New System.Drawing.Point(9, 21)
        multiPropertyEditor.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)

        groupBox.Text = groupInfo.Name

        ' The whole group is bound to the editor, so one editor shows all of the group's fields.
        multiPropertyEditor.BoundProperty = groupInfo
        Me.ObjectFlowLayoutPanel1.Controls.Add(groupBox)

        Return groupBox.Height + groupBox.Location.Y
    End Function

    ''' <summary>
    ''' The base closing logic is skipped in the designer.
    ''' </summary>
    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        If Not DesignMode Then
            MyBase.OnClosing(e)
        End If
    End Sub
#End Region

#Region " PRIVATE METHODS - UI FOR LON NAME INPUT "
    Private Sub ShortStackLonMarkObjectConfiguration_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.TextChanged
        ' A title is replaced only when it has no hyphen. The name comes from the first
        ' ShortStackGenericLonMarkObject shape found, and Exit For stops after that one shape.
        If Not Text.Contains("-") Then
            ' Each link in the chain is checked, so no name is looked up before a project is
            ' loaded.
            If Not Application Is Nothing AndAlso Not Application.ProjectManager Is Nothing AndAlso Not Application.ProjectManager.Project Is Nothing Then
                For Each bl As Shape In Application.ProjectManager.Project.GetShapesOfType(GetType(ShortStackGenericLonMarkObject), True)
                    Text = DirectCast(bl, ShortStackGenericLonMarkObject).GetDefaultGroupName(Me.LonMarkObjectId)
                    Exit For
                Next
            End If
        End If
    End Sub

#End Region

    Private Sub SetHelpContextId(ByVal value As Integer)
        ' An object id that matches no case keeps id 0.
        Dim id As Integer = 0

        Select Case value
            Case 8550
                id = 771
            Case 8540
                id = 772
            Case 8504, 8508
                id = 773
            Case 4310
                id = 774
            Case 4311
                id = 775
            Case 4312
                id = 776
            Case 4313
                id = 777
            Case 4314
                id = 778
        End Select

        ' The context id is set on the form itself.
        Me.HelpProvider1.SetContextId(Me, id)
    End Sub


End Class
End Namespace
