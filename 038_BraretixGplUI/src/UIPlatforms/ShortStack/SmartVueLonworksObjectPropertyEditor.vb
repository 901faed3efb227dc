' Builds its own editing controls: a label that shows the bound identifier as a resource name,
' plus two buttons added as extra controls. The controls are rebuilt on each display mode change,
' and LoadPropertyValue creates them on first use. It then fills the label from the
' SmartVueBindingInfo bound object and the module's resource manager. The link menu is rebuilt on
' every click by reflecting over the public ShortStackObjectIdentifierType values. A chosen item
' writes its identifier as a UInt32 into the bound property and reloads the label.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Shared.Runtime

Namespace UIPlatforms.ShortStack
''' <summary>
''' Edits the ResourceIdentifier of a SmartVue register binding: shows the name of the linked
''' LonWorks object, a "Link to" button whose menu lists the active objects of the device by kind
''' (one folder per kind), and a "Break link" button that sets the binding back to NotLinked.
''' </summary>
Public Class SmartVueLonworksObjectPropertyEditor
    Inherits Braretix.Network.Win.PropertyEditor

    ''' <summary>
    ''' Setting this through Resource reloads the label, because the name lookup needs this module's
    ''' resource manager.
    ''' </summary>
    Private m_Resource As ShortStackSmartVueModuleResource
    Private m_Label As Label
    ''' <summary>
    ''' WithEvents moves the Handles clauses to each new button that BuildMainControl assigns, so
    ''' rebuilt buttons stay wired.
    ''' </summary>
    Private WithEvents m_LinkButton As Button
    Private WithEvents m_BreakButton As Button
    ''' <summary>
    ''' Kept so that the previous menu can be disposed when the next click builds a new one.
    ''' </summary>
    Private WithEvents m_Menu As ContextMenuStrip

    Public Sub New()
        MyBase.New()
        Me.Name = "SmartVueLonworksObjectPropertyEditor"
    End Sub

    ''' <summary>
    ''' The SmartVue module whose resource manager holds the objects that can be linked.
    ''' </summary>
    <Browsable(False)> _
    Public Property Resource As ShortStackSmartVueModuleResource
        Get
            Return m_Resource
        End Get
        Set(value As ShortStackSmartVueModuleResource)
            m_Resource = value
            LoadPropertyValue()
        End Set
    End Property

    Public Overrides Function GetActiveControl() As Control
        Return m_Label
    End Function

    Protected Overrides Sub ChangeDisplayMode()
        BuildMainControl()
    End Sub

    Private Sub BuildMainControl()
        Me.DisposeContainerControls()
        m_Label = New Label()
        m_Label.AutoSize = True
        m_Label.Anchor = AnchorStyles.Left Or AnchorStyles.Top
        m_Label.TextAlign = ContentAlignment.MiddleLeft
        ControlContainer.Controls.Add(m_Label)
        ' Centres the label vertically. For example, a 24-pixel container and a 13-pixel label
        ' give (24 - 13) / 2 = 5.5, which CInt rounds to even, giving 6.
        m_Label.Top = CInt((ControlContainer.Height - m_Label.Height) / 2)

        m_LinkButton = New Button()
        m_LinkButton.Size = New Size(22, 22)
        m_LinkButton.Image = CustomizablePropertyManager.GetPropertyValue(Of Image)(GetType(SmartVueLonworksObjectPropertyEditor), "LinkTo")
        ' Both buttons are enabled only in Standard display mode; in any other mode the link
        ' cannot be changed.
        m_LinkButton.Enabled = (Me.DisplayMode = Braretix.Network.Win.PropertyEditorDisplayMode.Standard)
        m_BreakButton = New Button()
        m_BreakButton.Size = New Size(22, 22)
        m_BreakButton.Image = CustomizablePropertyManager.GetPropertyValue(Of Image)(GetType(SmartVueLonworksObjectPropertyEditor), "BreakLink")
        m_BreakButton.Enabled = m_LinkButton.Enabled
        ' Clearing first keeps only the two new buttons, however many times the controls are
        ' rebuilt.
        Me.ExtraControls.Clear()
        Me.ExtraControls.Add(m_LinkButton)
        Me.ExtraControls.Add(m_BreakButton)

        ApplyEditionColors()
        AddExtraControlsToLayout()
    End Sub

    Protected Overrides Sub LoadPropertyValue()
        If Me.BoundProperty Is Nothing Then Return
        ' The controls are created lazily, so a value load can come before any display mode
        ' change.
        If m_Label Is Nothing Then BuildMainControl()

        Dim text As String = String.Empty
        Dim bindingInfo As SmartVueBindingInfo = TryCast(Me.ObjectToBind, SmartVueBindingInfo)
        If bindingInfo IsNot Nothing AndAlso m_Resource IsNot Nothing Then
            ' The text stays empty unless the bound object is a SmartVueBindingInfo and a module
            ' resource has been set.
            text = bindingInfo.GetFullResourceNameFromObjectIdentifier(m_Resource.ResourceManager)
        End If
        m_Label.Text = text
        Me.PositionExtraControls()
    End Sub

    Private Sub m_BreakButton_Click(sender As Object, e As EventArgs) Handles m_BreakButton.Click
        If Me.BoundProperty Is Nothing Then Return
        Me.BoundProperty.Value = SmartVueBindingInfo.NotLinked
        LoadPropertyValue()
    End Sub

    Private Sub m_LinkButton_Click(sender As Object, e As EventArgs) Handles m_LinkButton.Click
        If Me.BoundProperty Is Nothing OrElse m_Resource Is Nothing Then Return
        ' Each click disposes the old menu and lists the objects as they are now.
        If m_Menu IsNot Nothing Then m_Menu.Dispose()
        m_Menu = New ContextMenuStrip()

        Dim manager As ResourceManager = m_Resource.ResourceManager
        Dim folderImage As Image = CustomizablePropertyManager.GetPropertyValue(Of Image)(GetType(SmartVueLonworksObjectPropertyEditor), "Folder")
        ' Each public static field of the enum is one identifier kind. Kinds with no associated
        ' resource type are skipped.
        For Each field As System.Reflection.FieldInfo In GetType(ShortStackObjectIdentifierType).GetFields(System.Reflection.BindingFlags.Static Or System.Reflection.BindingFlags.Public)
            Dim identifierType As ShortStackObjectIdentifierType = CType(field.GetValue(Nothing), ShortStackObjectIdentifierType)
            Dim resourceType As Type = New ShortStackObjectIdentifier(identifierType, 0).GetAssociatedResourceType()
            If resourceType Is Nothing Then Continue For

            ' The folder caption is the identifier text for instance 0, with trailing zeros and
            ' surrounding spaces removed.
            Dim folder As New ToolStripMenuItem(New ShortStackObjectIdentifier(identifierType, 0).ToString().TrimEnd("0"c).Trim(), folderImage)
            ' Slots from 0 to the platform maximum for the type are scanned. Empty slots and
            ' inactive resources are left out, and a folder with no items is not added.
            For index As Integer = 0 To manager.Project.DevicePlatform.GetMaximumNumberOfResource(resourceType) - 1
                Dim res As ShortStackResource = TryCast(manager.GetResourceInfo(resourceType, index), ShortStackResource)
                If res Is Nothing OrElse Not res.Active Then Continue For
                AddObjectItems(folder, res, identifierType)
            Next
            If folder.DropDownItems.Count > 0 Then m_Menu.Items.Add(folder)
        Next
        m_Menu.Show(m_LinkButton, New Point(0, m_LinkButton.Height))
    End Sub

    Private Sub AddObjectItems(folder As ToolStripMenuItem, res As ShortStackResource, identifierType As ShortStackObjectIdentifierType)
        ' Network variables and setpoints carry the field index in the low 11 bits of the instance.
        Dim rootNode As Braretix.Network.Data.Lon.Drf.TreeNodeBase = Nothing
        ' Only network variables with a structured type get one item per field. Setpoint constants
        ' always use their value node.
        If TypeOf res Is ShortStackNetworkVariableResource Then
            Dim nv As ShortStackNetworkVariableResource = DirectCast(res, ShortStackNetworkVariableResource)
            If nv.Type IsNot Nothing AndAlso nv.Type.TypeRootNode IsNot Nothing AndAlso nv.Type.TypeRootNode.IsStructure Then rootNode = nv.Type.TypeRootNode
        ElseIf TypeOf res Is ShortStackSetpointConstantResource Then
            rootNode = DirectCast(res, ShortStackSetpointConstantResource).Setpoint.ValueNode
        End If
        ' For these two kinds the resource index is shifted left by 11 bits. For example, index 3
        ' alone gives 6144, and field 2 of index 3 gives (3 << 11) Or 2 = 6146. Other resources
        ' use their index as it is.
        Dim shifted As Boolean = TypeOf res Is ShortStackNetworkVariableResource OrElse TypeOf res Is ShortStackSetpointConstantResource

        If rootNode Is Nothing Then
            AddLinkItem(folder, res.Name, New ShortStackObjectIdentifier(identifierType, If(shifted, res.Index << 11, res.Index)))
        Else
            Dim treeNodes As New List(Of Braretix.Network.Data.Lon.Drf.TreeNodeBase)
            ' Each node's position in the flattened list becomes its field index, so items follow
            ' the order used by FillTreeNodeList.
            ShortStackNetworkVariableResource.FillTreeNodeList(treeNodes, rootNode)
            For fieldIndex As Integer = 0 To treeNodes.Count - 1
                AddLinkItem(folder, String.Concat(res.Name, ".", treeNodes(fieldIndex).FullName), New ShortStackObjectIdentifier(identifierType, (res.Index << 11) Or fieldIndex))
            Next
        End If
    End Sub

    Private Sub AddLinkItem(folder As ToolStripMenuItem, text As String, identifier As ShortStackObjectIdentifier)
        Dim item As New ToolStripMenuItem(text)
        ' The Tag holds the identifier as a UInt32, the form that the bound property receives on
        ' click.
        item.Tag = identifier.ToUInt32()
        AddHandler item.Click, AddressOf OnLinkItemClick
        folder.DropDownItems.Add(item)
    End Sub

    Private Sub OnLinkItemClick(sender As Object, e As EventArgs)
        ' The value comes from the clicked item's Tag. The label is reloaded at once, but the menu
        ' stays as built until the next link click.
        Me.BoundProperty.Value = CType(DirectCast(sender, ToolStripMenuItem).Tag, UInt32)
        LoadPropertyValue()
    End Sub

End Class
End Namespace
