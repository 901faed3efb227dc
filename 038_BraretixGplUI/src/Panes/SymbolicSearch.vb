' Shows search matches from a project as a two-level tree and lets the user jump from a match to
' where it lives. The Find methods and the DisplaySearchResults overloads reduce their input to a
' sequence of objects and pass it, with a caption node, to DisplayResults. DisplayResults rebuilds
' the tree, fills the Name/Path/Type cells and keeps each model object in its node's Tag.
' Double-clicking a node passes that Tag to DisplayObject, which opens the document or resource
' view. Application must be assigned before any results are shown or opened, because both paths
' call through it, and its ProjectChanged event empties the tree.
Imports System.ComponentModel
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration
Imports Infragistics.Win.UltraWinTree
Imports Braretix.Gpl.Model.Configuration.Common.ViewModel
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.UI.Utils
Imports Braretix.Gpl.UI.Documents
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties


Namespace Panes

  Public Class SymbolicSearch
    Inherits UltraTree

#Region " Properties "


    ''' <summary>
    ''' Declared WithEvents so that m_Application_ProjectChanged is attached to whichever
    ''' application is assigned through the Application property.
    ''' </summary>
    Private WithEvents m_Application As GplApplication
#End Region


#Region " Properties "


    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property Application() As GplApplication
      Get
        Return m_Application
      End Get
      Set(ByVal value As GplApplication)
        m_Application = value
      End Set
    End Property
#End Region

#Region "Methods"
    Public Sub New()
    End Sub

    Protected Overrides Sub OnBeginInit()
      MyBase.OnBeginInit()
      If (Not Me.DesignMode) Then
        ' Everything below runs only at run time, so the designer never stores the generated
        ' column set or overrides.
        Me.Override.SelectionType = Infragistics.Win.UltraWinTree.SelectType.Extended
        Me.ColumnSettings.AutoGenerateColumnSets = False
        Me.DisplayStyle = UltraTreeDisplayStyle.WindowsVista
        Me.ColumnSettings.AutoFitColumns = AutoFitColumns.ResizeAllColumns

        ' Level 1 nodes (the matches) get the Name, Path and Type cells from this set.
        ' DisplayResults later reads ColumnSets(0), which is this set.
        Dim resultColumnSet As New UltraTreeColumnSet()
        resultColumnSet.Key = "Results"
        resultColumnSet.ColumnAutoSizeMode = ColumnAutoSizeMode.AllNodes
        resultColumnSet.Columns.Add("Name")
        resultColumnSet.Columns.Add("Path")
        resultColumnSet.Columns.Add("Type")
        Me.ColumnSettings.ColumnSets.Add(resultColumnSet)

        ' The overrides are matched to node levels by their position in the list. The empty first
        ' override leaves the level 0 caption node without columns. The second one shows the
        ' columns on the result nodes beneath it.
        Dim rootLevelOverride As New Override()
        Me.NodeLevelOverrides.Add(rootLevelOverride)

        Dim resultLevelOverride As New Override()
        resultLevelOverride.ColumnSet = resultColumnSet
        resultLevelOverride.ShowColumns = Infragistics.Win.DefaultableBoolean.True
        Me.NodeLevelOverrides.Add(resultLevelOverride)

      End If
    End Sub


    Public Sub FindOutgoingTagReferences(ByVal tag As Blocks.OutgoingTag)
      Dim results As New PowerList(Of IGraphicalObject)

      For Each incomingTag As Blocks.IncomingTag In tag.GetIncomingTags

        results.Add(incomingTag)
      Next
      ' The count in the caption is the full number of matches, although DisplayResults adds at
      ' most 1000 rows.
      Dim rootNode As New UltraTreeNode("", String.Format("Search tag references results for tag name ""{0}"" in project  ({1} matches)", tag.TagName, results.Count))
      DisplayResults(results, rootNode)

    End Sub

    ''' Summary:
    '''     Searches for the blocks assigned to a reserved resource
    Public Sub FindLimitedResourceBlockReferences(limitedResource As Configuration.ResourceUsageInfo)

      Dim results As New PowerList(Of Model.Shapes.IGraphicalObject)

      ' Only users that are blocks are kept, so other kinds of resource users are neither counted
      ' nor shown.
      For Each resourceUser As Configuration.ResourceUserInfo In limitedResource.ResourceUsers
        If TypeOf resourceUser.User Is Model.Shapes.Blocks.Block Then
          results.Add(resourceUser.User)
        End If

      Next
      Dim rootNode As New UltraTreeNode("", String.Format("Search references results for resource ""{0}"" in project  ({1} matches)", limitedResource.Name, results.Count))
      DisplayResults(results, rootNode)
    End Sub


    Protected Overrides Sub OnDoubleClick(ByVal e As System.EventArgs)
      MyBase.OnDoubleClick(e)

      ' A node whose RootNode is itself is the caption node, so double-clicking the caption does
      ' nothing.
      If Me.SelectedNodes.Count <> 0 AndAlso Me.SelectedNodes(0) IsNot Me.SelectedNodes(0).RootNode Then
        Dim obj As Object = Me.SelectedNodes(0).Tag
        ' A match that can no longer be opened is removed from the list, so later clicks on it
        ' cannot fail again.
        If Not DisplayObject(obj) Then
          Me.SelectedNodes(0).Remove()
        End If
      End If
    End Sub

    Public Sub DisplaySearchResults(ByVal searchResultCaption As String, ByVal results As List(Of SearchResultItem))
      Dim objResults As New List(Of Object)
      ' Only the wrapped Item of each SearchResultItem is kept, because DisplayResults handles the
      ' model objects themselves.
      For Each result As SearchResultItem In results
        objResults.Add(result.Item)
      Next
      DisplaySearchResults(searchResultCaption, objResults)

    End Sub

    Public Sub DisplaySearchResults(ByVal searchResultCaption As String, ByVal results As IEnumerable(Of Object))
      DisplayResults(results, New UltraTreeNode("", searchResultCaption))
    End Sub

    ''' <summary>
    ''' Display the symbolic search results in the control
    ''' </summary>
    ''' <param name="results"></param>
    ''' <param name="rootNode"></param>
    ''' <remarks></remarks>
    Private Sub DisplayResults(ByVal results As IEnumerable(Of Object), ByVal rootNode As UltraTreeNode)
      ' Each call replaces the previous results. Their node tags are released first through
      ' ClearNodes.
      Me.BeginUpdate()
      ClearNodes()

      Me.Nodes.Add(rootNode)
      rootNode.LeftImages.Add(GplApplication.GetApplicationImage("Find"))

      Const MatchLimit As Integer = 1000
      Dim matchCount As Integer

      Dim path As String = String.Empty
      Dim description As String = String.Empty
      For Each res As Object In results
        ' The limit is checked before counting, so at most 1000 result nodes are created and the
        ' rest are skipped without error.
        If matchCount >= MatchLimit Then
          Exit For
        End If

        matchCount += 1
        path = String.Empty
        description = String.Empty
        Dim name As String
        ' A result that is neither an IGraphicalObject nor an IObjectPropertyContainer stops the
        ' whole display with an ArgumentException.
        If TypeOf res Is IGraphicalObject Then
          name = DirectCast(res, IGraphicalObject).Name
        ElseIf TypeOf res Is IObjectPropertyContainer Then
          name = DirectCast(res, IObjectPropertyContainer).Name
        Else
          Throw New ArgumentException("Invalid Object Type")
        End If

        If TypeOf res Is Shape Then
          path = DirectCast(res, Shape).NamePath
          description = DirectCast(res, Shape).ProgrammaticName
        ElseIf TypeOf res Is ComponentViewModel Then
          path = String.Format("Resources Configuration:{0}", name)
          description = DirectCast(DirectCast(res, ComponentViewModel).ModelObject, ResourceUsageInfo).GetDefaultNameToDisplay
        ElseIf TypeOf res Is AdvancedConfigurableResource Then
          path = String.Format("Resources Configuration:{0}", name)
          description = DirectCast(res, ResourceUsageInfo).GetDefaultNameToDisplay
        End If

        ' Tag names replace the shape's own name in the last segment of the path. For example,
        ' "Main/Page1/T3" with tag name "Motor" becomes "Main/Page1/Motor". If the path has no
        ' "/", LastIndexOf gives -1 and only the tag name is left.
        If TypeOf res Is OutgoingTag Then
          name = "Ref: " & DirectCast(res, OutgoingTag).TagName
          path = path.Remove(path.LastIndexOf("/") + 1) + DirectCast(res, OutgoingTag).TagName
        ElseIf TypeOf res Is IncomingTag Then
          name = "Ref: " & DirectCast(res, IncomingTag).TagName
          path = path.Remove(path.LastIndexOf("/") + 1) + DirectCast(res, IncomingTag).TagName
        ElseIf TypeOf res Is Shape Then
          path = DirectCast(res, Shape).NamePath
          description = DirectCast(res, Shape).ProgrammaticName
        ElseIf TypeOf res Is IPort Then
          path = DirectCast(res, IPort).Block.NamePath & "." & res.Name
          If TypeOf res Is ExportedInputPort Then
            description = "Exported Input Port"
          ElseIf TypeOf res Is ExportedOutputPort Then
            description = "Exported Output Port"

          End If
        End If


        Dim nodeItem As UltraTreeNode = rootNode.Nodes.Add("")
        nodeItem.Cells("Name").Value = name
        nodeItem.Cells("Path").Value = path
        nodeItem.Cells("Type").Value = description
        nodeItem.Tag = res

        ' The checks run in order, so a resource view model takes its own image before any later
        ' test. A shape whose GetImage is Nothing falls through to the port checks.
        Dim image As Image = Nothing
        If TypeOf res Is ComponentViewModel Then
          image = DirectCast(res, ComponentViewModel).GetImage
        ElseIf TypeOf res Is AdvancedConfigurableResource Then
          image = DirectCast(res, ResourceUsageInfo).GetImage
        ElseIf TypeOf res Is Shape AndAlso Not (DirectCast(res, Shape).GetImage Is Nothing) Then
          image = DirectCast(res, Shape).GetImage
        ElseIf TypeOf (res) Is ExportedInputPort Then
          image = Shape.GetBlockImage("ExportedInputPort")
        ElseIf TypeOf (res) Is ExportedOutputPort Then
          image = Shape.GetBlockImage("ExportedOutputPort")

        End If
        ' Cells(0) is the Name column, so the icon sits in front of the name.
        nodeItem.Cells(0).Appearance.Image = image
      Next

      rootNode.Expanded = True

      'Size to preferred size
      For Each col As UltraTreeNodeColumn In Me.ColumnSettings.ColumnSets(0).Columns
        col.LayoutInfo.ResetMinimumCellSize()
        col.PerformAutoResize(ColumnAutoSizeMode.AllNodes)
        col.LayoutInfo.MinimumCellSize = New Size(col.LayoutInfo.PreferredCellSize.Width + 10, 0)
      Next
      Me.EndUpdate()


      ' The pane is brought into view only after EndUpdate, with the finished tree.
      m_Application.ShowDockedControl(Me)

    End Sub


#Region "Methods SearchControl"


    Public Function DisplayObject(ByVal obj As Object) As Boolean
      Return DisplayObject(obj, True)
    End Function


    ''' <summary>
    ''' Returns True only when a view for obj was shown. OnDoubleClick depends on this value to
    ''' discard stale matches.
    ''' </summary>
    Public Function DisplayObject(ByVal obj As Object, ByVal focusDocument As Boolean) As Boolean
      Dim docController As DrawingDocumentController = Nothing

      If TypeOf obj Is ComponentViewModel Then
        'Resource to display
        m_Application.UIPlatform.ShowResourceConfiguration(New AdvancedConfigurableResource() {DirectCast(obj, ComponentViewModel).ModelObject})
        Return True
      ElseIf TypeOf obj Is AdvancedConfigurableResource Then
        'Resource to display
        m_Application.UIPlatform.ShowResourceConfiguration(New AdvancedConfigurableResource() {obj})
        Return True
      ElseIf TypeOf obj Is Shape Then
        'Shape to display
        If DirectCast(obj, Shape).Document Is Nothing Then
          Return False
        End If
        'Get Document Associated
        docController = m_Application.ProjectManager.GetDocumentControllerFromDocument(DirectCast(obj, Shape).Document, True)

      ElseIf TypeOf (obj) Is ExportedPort Then
        Dim port As ExportedPort = DirectCast(obj, ExportedPort)
        If port.Block Is Nothing Then
          Return False
        End If
        'Get Document Associated
        docController = m_Application.ProjectManager.GetDocumentControllerFromDocument(DirectCast(port, IPort).Block, True)

      ElseIf TypeOf (obj) Is IPort Then
        If DirectCast(obj, Model.Shapes.Blocks.IPort).Block Is Nothing OrElse DirectCast(DirectCast(obj, Model.Shapes.Blocks.IPort).Block, Shape).Document Is Nothing Then
          Return False
        Else
          'Get Document Associated
          docController = m_Application.ProjectManager.GetDocumentControllerFromDocument(DirectCast(DirectCast(obj, Model.Shapes.Blocks.IPort).Block, Shape).Document, True)
        End If

      End If
      ' docController stays Nothing for object types not handled above, and then the result is
      ' False.
      If docController IsNot Nothing Then
        'Set Activate, this will reload and return immediately if it is activated
        m_Application.ProjectManager.ActivateDocument(docController)

        If TypeOf obj Is ExportedPort Then
          Dim port As ExportedPort = DirectCast(obj, ExportedPort)
          ' The port is shown only if its block belongs to the open project and still lists it
          ' among its input or output ports. A port removed since the search gives False.
          If port.Block IsNot Nothing AndAlso port.Block.Project Is m_Application.ProjectManager.Project Then
            If port.Block.InputPorts.Contains(port) OrElse port.Block.OutputPorts.Contains(port) Then
              docController.EnsureGraphicalObjectVisible(port, True, focusDocument)
              Return True
            End If
          End If
          Return False
        Else
          ' here, we MUST load the object once again from the model, because it may not 
          ' have been available at the beginning (in workspace projects)
          Dim sh As Shape = TryCast(obj, Shape)
          If sh Is Nothing Then
            ' A port that is not a shape is shown through its block.
            sh = DirectCast(DirectCast(obj, Model.Shapes.Blocks.IPort).Block, Shape)
          End If
          ' Objects from another project than the one open in the ProjectManager are not shown,
          ' and False is returned.
          If sh.Project Is m_Application.ProjectManager.Project Then
            docController.EnsureGraphicalObjectVisible(sh, True, focusDocument)
            Return True
          End If

          Return False
        End If

      End If

      Return False
    End Function

#End Region

    Private Sub m_Application_ProjectChanged(ByVal sender As System.Object, ByVal e As Documents.ProjectChangedEventArgs) Handles m_Application.ProjectChanged
      ' Results from the previous project would point to objects that are no longer open, so the
      ' tree is emptied.
      ClearNodes()
    End Sub

    Private Sub ClearNodes()
      ' The tags are cleared before the nodes are removed, so no node left over keeps a reference
      ' to a model object.
      ClearNodeTags(Me.Nodes)
      Me.Nodes.Clear()

    End Sub

    Private Sub ClearNodeTags(ByVal nodes As TreeNodesCollection)
      ' Recurses depth-first into every child collection, so the caption node and all result nodes
      ' below it lose their tags.
      For Each node As UltraTreeNode In nodes
        node.Tag = Nothing
        ClearNodeTags(node.Nodes)

      Next
    End Sub

#End Region

  End Class

End Namespace
