' Edits the local-time and UTC recipient lists of an automatic time-sync resource through a tree
' with two fixed root nodes, one per list. On load, each list is copied into child nodes whose Tag
' holds the recipient element and whose text is its name. Selecting a child binds it to the
' recipient editor, and the context toolbar adds, deletes or renames children in the tree only.
' The resource's arrays are rebuilt from the tree in PerformValidation, so tree edits reach the
' resource only through that call or through the public SaveBacnetRecipients.
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Configuration
Imports System.Text.RegularExpressions
Imports Braretix.Shared.Runtime
Imports Infragistics.Win.UltraWinTree

Namespace UIPlatforms.Bacnet
Partial Public Class TimeSyncServiceConfiguration
    Inherits BacnetResourceConfiguration
    ''' <summary>
    ''' Prefix for generated names such as "Recipient 3"; the Delete renumbering pattern is built
    ''' from it too, so changing it changes which names get renumbered.
    ''' </summary>
    Private DefaultRecipientName As String = "Recipient"
    Private m_Application As GplApplication

    ''' <summary>
    ''' Casts the base Resource; a resource of any other type makes CType throw an
    ''' InvalidCastException.
    ''' </summary>
    Public ReadOnly Property AutomaticTimeSyncResource() As BacnetAutomaticTimeSyncResource
        Get
            Return CType(Resource, BacnetAutomaticTimeSyncResource)
        End Get
    End Property

    Private Sub TimeSyncServiceConfiguration_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Set the help file
        Me.HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath()

        ' The editor starts with no recipient; one is bound only when a child node is selected.
        rcRecipient.Recipient = Nothing
        rcRecipient.Application = Application
        rcRecipient.EnableBroadcast = True

        InitializeView()

        CustomizablePropertyManager.InvokeMethod("Window", Me)

    End Sub

    Private Sub InitializeView()
        ' Both roots are looked up by key, so nodes with these keys must already exist in the
        ' tree.
        Dim timesyncNode As UltraTreeNode = utTimeSyncRecipients.Nodes("TimeSyncRecipients")
        Dim utctimesyncNode As UltraTreeNode = utTimeSyncRecipients.Nodes("UtcTimeSyncRecipients")

        LoadBacnetRecipients(AutomaticTimeSyncResource.Recipients, AutomaticTimeSyncResource.RecipientNames, timesyncNode)
        LoadBacnetRecipients(AutomaticTimeSyncResource.UtcRecipients, AutomaticTimeSyncResource.UtcRecipientNames, utctimesyncNode)

        ' Only a root that received children is expanded.
        timesyncNode.Expanded = timesyncNode.Nodes.Count > 0
        utctimesyncNode.Expanded = utctimesyncNode.Nodes.Count > 0

        ' Selecting the local root runs AfterSelect, which disables the editor and hides Delete
        ' until a child is chosen.
        timesyncNode.Selected = True
        utTimeSyncRecipients.ActiveNode = timesyncNode
    End Sub
    Public Overrides Function PerformValidation() As Boolean
        ' The tree is written back first so that adds, deletes and renames are in the resource
        ' before the editor and the base class validate; an editor failure returns False before
        ' base validation runs.
        SaveBacnetRecipients()
        If Not rcRecipient.PerformValidation() Then
            Return False
        End If
        Return MyBase.PerformValidation()
    End Function

    ''' <summary>
    ''' The names array may be shorter than the recipients array. Missing names are appended in
    ''' order: 3 recipients with 1 name gives the keys recipient2 and recipient3 with the values
    ''' "Recipient 2" and "Recipient 3". This keeps Elements(i) valid below.
    ''' </summary>
    Private Sub LoadBacnetRecipients(recipients As DynamicArrayProperty(Of BacnetRecipientProperty), recipientsNames As DynamicArrayProperty(Of StringProperty), rootNode As UltraTreeNode)
        For i As Integer = 0 To recipients.Elements.Count - 1
            Dim node As New UltraTreeNode()

            If i >= recipientsNames.Elements.Count Then
                Dim objectNameProp As New StringProperty(AutomaticTimeSyncResource, String.Format("recipient{0}", i + 1))
                objectNameProp.Value = String.Format("{0} {1}", DefaultRecipientName, i + 1)

                recipientsNames.AddElement(objectNameProp)
            End If

            node.Text = CStr(recipientsNames.Elements(i).Value)
            ' The Tag carries the recipient element, and saving reads it back from here in tree
            ' order.
            node.Tag = recipients.Elements(i)
            node.Override.LabelEdit = Infragistics.Win.DefaultableBoolean.True
            rootNode.Nodes.Add(node)
        Next
    End Sub

    ''' <summary>
    ''' Both arrays are cleared and refilled in tree order. Name keys are the root's text plus a
    ''' zero-based counter (i starts at 0), e.g. X0, X1 for a root labelled X, unlike the one-based
    ''' keys used on load.
    ''' </summary>
    Private Sub SaveBacnetRecipients(rootNode As UltraTreeNode, bacnetRecipients As DynamicArrayProperty(Of BacnetRecipientProperty), recipientsNames As DynamicArrayProperty(Of StringProperty))
        bacnetRecipients.ClearElements()
        recipientsNames.ClearElements()
        Dim i As Integer

        For Each node As UltraTreeNode In rootNode.Nodes
            bacnetRecipients.AddElement(CType(node.Tag, BacnetRecipientProperty))
            Dim objectNameProp As StringProperty = recipientsNames.CreateEmptyElement(String.Format(rootNode.Text & "{0}", i))
            objectNameProp.Value = node.Text
            recipientsNames.AddElement(objectNameProp)

            i += 1
        Next
    End Sub

    Public Sub SaveBacnetRecipients()
        SaveBacnetRecipients(utTimeSyncRecipients.Nodes("TimeSyncRecipients"), AutomaticTimeSyncResource.Recipients, AutomaticTimeSyncResource.RecipientNames)
        SaveBacnetRecipients(utTimeSyncRecipients.Nodes("UtcTimeSyncRecipients"), AutomaticTimeSyncResource.UtcRecipients, AutomaticTimeSyncResource.UtcRecipientNames)
    End Sub

    ''' <summary>
    ''' A right-click selects the node under the pointer so the menu acts on it; on empty space the
    ''' selection is cleared, and BeforeToolDropdown then cancels the menu.
    ''' </summary>
    Private Sub utTimeSyncRecipients_MouseDown(sender As Object, e As MouseEventArgs) Handles utTimeSyncRecipients.MouseDown
        Dim nodeUnderMouse As UltraTreeNode = utTimeSyncRecipients.GetNodeFromPoint(e.Location)
        If e.Button = MouseButtons.Right Then
            utTimeSyncRecipients.SelectedNodes.Clear()
            If nodeUnderMouse IsNot Nothing Then
                nodeUnderMouse.Selected = True
            End If
        End If
    End Sub

    Private Sub utTimeSyncRecipients_AfterSelect(sender As Object, e As SelectEventArgs) Handles utTimeSyncRecipients.AfterSelect
        ' Only a single-node selection updates the editor and toolbar; a root disables editing,
        ' Delete and Rename.
        If e.NewSelections.Count = 1 Then
            If e.NewSelections(0).IsRootLevelNode Then
                rcRecipient.Enabled = False
                utmMain.Tools("Delete").SharedProps.Visible = False
                utmMain.Tools("Delete").SharedProps.Enabled = False
                utmMain.Tools("Rename").SharedProps.Enabled = False
            Else
                rcRecipient.Recipient = CType(e.NewSelections(0).Tag, BacnetRecipientProperty)
                rcRecipient.RecipientName = e.NewSelections(0).Text
                rcRecipient.Enabled = True
                utmMain.Tools("Delete").SharedProps.Visible = True
                utmMain.Tools("Delete").SharedProps.Enabled = True
                utmMain.Tools("Rename").SharedProps.Enabled = True
            End If
        End If
    End Sub

    Private Sub utTimeSyncRecipients_BeforeCollapse(sender As Object, e As CancelableNodeEventArgs) Handles utTimeSyncRecipients.BeforeCollapse
        ' Collapse is always cancelled so both lists stay visible.
        e.Cancel = True
    End Sub

    Private Sub utTimeSyncRecipients_AfterLabelEdit(sender As Object, e As NodeEventArgs) Handles utTimeSyncRecipients.AfterLabelEdit
        ' Keeps the editor's name in step with the edited label; the label itself is what gets
        ' saved.
        rcRecipient.RecipientName = e.TreeNode.Text
    End Sub

    Private Sub utmMain_BeforeToolDropdown(sender As Object, e As Infragistics.Win.UltraWinToolbars.BeforeToolDropdownEventArgs) Handles utmMain.BeforeToolDropdown
        If utTimeSyncRecipients.SelectedNodes.Count = 0 Then
            e.Cancel = True
            Exit Sub
        End If

        ' Rename is hidden for roots because their labels are not list entries.
        If utTimeSyncRecipients.SelectedNodes(0).IsRootLevelNode Then
            utmMain.Tools("Rename").SharedProps.Visible = False
        Else
            utmMain.Tools("Rename").SharedProps.Visible = True
        End If

        utmMain.Tools("Add").SharedProps.Enabled = True
    End Sub


    Private Sub utmMain_ToolClick(sender As Object, e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles utmMain.ToolClick
        If utTimeSyncRecipients.SelectedNodes.Count = 0 Then
            Exit Sub
        End If

        ' Works from the selection's root, so Add on a child adds to that child's list.
        Dim rootNode As UltraTreeNode = utTimeSyncRecipients.SelectedNodes(0).RootNode

        Select Case e.Tool.Key
            Case "Add"
                Dim recipients As DynamicArrayProperty(Of BacnetRecipientProperty) = GetRecipientsListFromRootNode(rootNode)
                ' The limit comes from the resource array: with a maximum of 4 and 4 nodes, an
                ' error is shown instead.
                If rootNode.Nodes.Count < recipients.MaximumNumberOfElements Then
                    ' Numbered from the current count: 2 existing nodes give "Recipient 3".
                    Dim name = String.Format("{0} {1}", DefaultRecipientName, rootNode.Nodes.Count + 1)
                    Dim newnode = New UltraTreeNode(String.Format("", rootNode.Nodes.Count), name)
                    ' The new recipient exists only in the tree until SaveBacnetRecipients adds it
                    ' to the resource.
                    Dim bacnetRecipient As New BacnetRecipientProperty(Me, name)
                    newnode.Tag = bacnetRecipient
                    rootNode.Nodes.Add(newnode)
                    rootNode.Expanded = True
                    utTimeSyncRecipients.ActiveNode = newnode
                    newnode.Selected = True
                    newnode.Override.LabelEdit = Infragistics.Win.DefaultableBoolean.True
                    newnode.BeginEdit()
                Else
                    MessageBox.Show(String.Format("The maximum number of {0} Time Sync Recipients is {1}.", IIf(IsUtcRecipientsList(rootNode), "UTC", ""), recipients.MaximumNumberOfElements), ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If

            Case "Delete"
                ' Removal affects only the tree; the resource changes on the next save.
                utTimeSyncRecipients.SelectedNodes(0).Remove()

                'Rename existing orphan Recipients
                Dim regexp As String = String.Format("{0} \d", DefaultRecipientName)

                For i As Integer = 0 To rootNode.Nodes.Count - 1
                    ' The pattern is unanchored, so any label containing "Recipient" then a space
                    ' and a digit is renumbered by position. Deleting the second of "Recipient
                    ' 1..3" turns "Recipient 3" into "Recipient 2", and "My Recipient 9" becomes
                    ' its position number too.
                    If Regex.Match(rootNode.Nodes(i).Text, regexp).Success Then
                        rootNode.Nodes(i).Text = String.Format("{0} {1}", DefaultRecipientName, i + 1)

                    End If
                Next

                ' Reselecting the active node reruns AfterSelect so the editor and toolbar match
                ' the node left active.
                utTimeSyncRecipients.ActiveNode.Selected = True
            Case "Rename"
                utTimeSyncRecipients.SelectedNodes(0).BeginEdit()
        End Select
    End Sub

    Private Function GetRecipientsListFromRootNode(rootNode As UltraTreeNode) As DynamicArrayProperty(Of BacnetRecipientProperty)
        If IsUtcRecipientsList(rootNode) Then
            Return AutomaticTimeSyncResource.UtcRecipients
        End If
        Return AutomaticTimeSyncResource.Recipients
    End Function

    ''' <summary>
    ''' Any root other than the local one is treated as the UTC list.
    ''' </summary>
    Private Function IsUtcRecipientsList(rootNode As UltraTreeNode) As Boolean
        If rootNode Is utTimeSyncRecipients.Nodes("TimeSyncRecipients") Then
            Return False
        End If
        Return True
    End Function

End Class
End Namespace
