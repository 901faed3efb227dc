''' <summary>
''' An Action that skins an UltraTree. Execute sets the display style and has three
''' UltraAppearanceWithBorderManager actions restyle the node, selected and hot-track appearances.
''' It then styles headers for multi-column trees, or sets lines, expansion indicators, a creation
''' filter and node images for simple trees. Node images come from NodeImages, keyed by the full
''' type name of each node's Tag. When NodeImages is empty, they come from the "Images" customizable
''' property owner found on the form or an ancestor control, keyed by node key. A replaced bitmap is
''' disposed only if it is not the one being applied again.
''' </summary>
Public Class UltraTreeAppearancesManager
  Inherits Action

#Region "Propriétés Publiques"

  Public Property DisplayStyle As Infragistics.Win.UltraWinTree.UltraTreeDisplayStyle

  Public Property FullRowSelect As Boolean

  Public Property ShowLines As Boolean

  Public Property ShowRootLines As Boolean

  Public Property ShowExpansionIndicator As Boolean

  Public Property Appearance As UltraAppearanceManager

  Public Property SelectedAppearance As UltraAppearanceManager

  Public Property HotTrackAppearance As UltraAppearanceManager

  ''' <summary>
  ''' Maps the full type name of a node Tag to its image. It is not set by the constructor; when it
  ''' is Nothing or empty, SetNodeImages falls back to the key-based lookup.
  ''' </summary>
  Public Property NodeImages As Dictionary(Of String, Bitmap)

  Public Property Application As SkinApplication

#End Region

#Region "Methodes Publiques"

  'Constructor
  Public Sub New(ByVal app As UltraAppearanceManager, ByVal selectedApp As UltraAppearanceManager, ByVal hotTrackApp As UltraAppearanceManager, ByVal application As SkinApplication)

    '---------------------------------------------------------------------------------
    '   Variable initialisation

    Me.DisplayStyle = Infragistics.Win.UltraWinTree.UltraTreeDisplayStyle.WindowsVista
    ' Defaults applied to simple trees: full row select on, connecting lines and root lines off.
    Me.FullRowSelect = True
    Me.ShowLines = False
    Me.ShowRootLines = False
    Me.ShowExpansionIndicator = True

    '---------------------------------------------------------------------------------
    '   Other action initialization

    'Appearance initialization
    Me.Appearance = New UltraAppearanceWithBorderManager(app.BackColor, app.ForeColor, app.BackGradientStyle)
    ' Like Appearance, the selected and hot-track managers keep only the back color, fore color
    ' and gradient style of the passed managers; a Nothing argument makes these property reads
    ' throw.
    Me.SelectedAppearance = New UltraAppearanceWithBorderManager(selectedApp.BackColor, selectedApp.ForeColor, selectedApp.BackGradientStyle)
    Me.HotTrackAppearance = New UltraAppearanceWithBorderManager(hotTrackApp.BackColor, hotTrackApp.ForeColor, hotTrackApp.BackGradientStyle)

    'Application initialization
    Me.Application = application

  End Sub


  ''' <summary>
  ''' Anything other than an UltraTree is ignored. Appearances are applied before the tree-shape
  ''' test, so multi-column and simple trees both get them.
  ''' </summary>
  Public Overrides Sub Execute(ByVal value As Object, ByVal ParamArray params() As Object)

    '---------------------------------------------------------------------------------
    '   Test if is a Tree
    If (value IsNot Nothing AndAlso TypeOf value Is Infragistics.Win.UltraWinTree.UltraTree) Then

      Dim item As Infragistics.Win.UltraWinTree.UltraTree = CType(value, Infragistics.Win.UltraWinTree.UltraTree)

      '-------------------------------------------------------------------------------
      '   Change the display style
      item.DisplayStyle = Me.DisplayStyle

      '-------------------------------------------------------------------------------
      '   Call an action to change the node looks
      Me.Appearance.Execute(item.Override.NodeAppearance)
      Me.SelectedAppearance.Execute(item.Override.SelectedNodeAppearance)
      Me.HotTrackAppearance.Execute(item.Override.HotTrackingNodeAppearance)

      '-------------------------------------------------------------------------------
      '   Change others settings
      If item.ViewStyle = Infragistics.Win.UltraWinTree.ViewStyle.OutlookExpress OrElse item.ColumnSettings.ColumnSets.Count > 0 Then
        '-----------------------------------------------------------------------------
        '   Multi-column tree
        item.ColumnSettings.HeaderStyle = Infragistics.Win.HeaderStyle.WindowsXPCommand
      Else
        '-----------------------------------------------------------------------------
        '   Simple Tree
        item.FullRowSelect = Me.FullRowSelect
        item.ShowLines = Me.ShowLines
        item.ShowRootLines = Me.ShowRootLines
        ' Expansion indicators are hidden for root nodes only, and the new creation filter
        ' replaces any filter the tree already had.
        item.HideExpansionIndicators = Infragistics.Win.UltraWinTree.HideExpansionIndicators.RootNodes
        item.CreationFilter = New UltraTreeRootExpansionIndicatorPatcher
        ' Node images are set only for simple trees, after all other settings.
        SetNodeImages(item)
      End If

    End If

  End Sub

#End Region

#Region "Methodes Privées"

  ''' <summary>
  ''' An empty tree is left alone. A non-empty NodeImages map takes precedence over the per-key
  ''' lookup; the two are never combined.
  ''' </summary>
  Private Sub SetNodeImages(ByVal tree As Infragistics.Win.UltraWinTree.UltraTree)

    If tree.Nodes.Count > 0 Then
      If Me.NodeImages IsNot Nothing AndAlso Me.NodeImages.Count > 0 Then
        SetNodeImagesByNodeType(tree.Nodes)
      Else
        SetNodeImagesByNodeKey(tree)
      End If
    End If

  End Sub

  Private Sub SetNodeImagesByNodeType(ByVal nodes As Infragistics.Win.UltraWinTree.TreeNodesCollection)

    ' Walks the whole subtree depth first. A node whose Tag is Nothing, or whose Tag type has no
    ' entry, keeps its image; for example, a Tag of type System.String matches only the key
    ' "System.String".
    For Each item As Infragistics.Win.UltraWinTree.UltraTreeNode In nodes
      Dim obj As Object = item.Tag
      If obj IsNot Nothing AndAlso Me.NodeImages.ContainsKey(obj.GetType().FullName) Then
        ChangeNodeImage(item, Me.NodeImages(obj.GetType().FullName))
      End If
      If item.Nodes.Count > 0 Then SetNodeImagesByNodeType(item.Nodes)
    Next

  End Sub

  Private Sub ChangeNodeImage(ByVal node As Infragistics.Win.UltraWinTree.UltraTreeNode, ByVal image As Bitmap)

    ' The previous image is the first left image if there is one, otherwise the appearance image.
    ' TryCast yields Nothing when it is not a Bitmap, and then nothing is disposed.
    Dim previousImage As Bitmap = TryCast(If(node.LeftImages.Count > 0, node.LeftImages(0), If(node.Override.NodeAppearance.Image IsNot Nothing, node.Override.NodeAppearance.Image, Nothing)), Bitmap)

    ' The new image goes to the appearance image and the left images are cleared, so the node
    ' shows only one of the two.
    node.LeftImages.Clear()
    node.Override.NodeAppearance.Image = image

    ' The replaced image is disposed at once, unless it is the same instance being applied, so a
    ' shared NodeImages bitmap survives when it is applied again, or another node of the tree still
    ' shows it. Disposal errors are only logged at Debug level.
    If previousImage IsNot Nothing AndAlso previousImage IsNot image AndAlso Not IsImageShown(node.Control.Nodes, previousImage) Then

      Try
        previousImage.Dispose()
      Catch ex As Exception
        NLog.LogManager.GetLogger("GfxSkin").Debug(ex.ToString())
      End Try

    End If

  End Sub

  ''' <summary>
  ''' True when a node of the collection or of its subtrees shows the image, as its first left image
  ''' or as its appearance image.
  ''' </summary>
  Private Function IsImageShown(ByVal nodes As Infragistics.Win.UltraWinTree.TreeNodesCollection, ByVal image As Bitmap) As Boolean

    ' Called on the whole tree after the node was updated, so the node's own new image is already
    ' in place when this search runs.
    For Each item As Infragistics.Win.UltraWinTree.UltraTreeNode In nodes
      If (item.LeftImages.Count > 0 AndAlso item.LeftImages(0) Is image) OrElse item.Override.NodeAppearance.Image Is image OrElse IsImageShown(item.Nodes, image) Then Return True
    Next
    Return False

  End Function

  ''' <summary>
  ''' Entry point for key-based images. The form is the owner when it has an "Images" customizable
  ''' property; otherwise FindOwner climbs from the tree. Without a form or an owner nothing
  ''' changes.
  ''' </summary>
  Public Sub SetNodeImagesByNodeKey(ByVal value As Infragistics.Win.UltraWinTree.UltraTree)
    Dim control As Control = CType(value, Control)
    ' FindForm gives Nothing while the tree is not placed on a form.
    Dim f As Form = CType(value, Control).FindForm()
    If (control IsNot Nothing AndAlso f IsNot Nothing) Then

      Dim owner As Control = Nothing
      If Braretix.Shared.Runtime.CustomizablePropertyManager.Exists(f.GetType(), "Images") Then
        owner = f
      Else
        owner = FindOwner(control, f)
      End If

      If (owner IsNot Nothing) Then
        Dim type As Type = owner.GetType()
        Dim backup As New List(Of Bitmap)
        ' Lookups use the owner's type, so a node with key K gets the Bitmap held by that type's
        ' property named K.
        SetNodeImagesByNodeKey(value.Nodes, backup, type)

        ' Replaced bitmaps are disposed together only after the whole tree has been walked. The
        ' list holds one entry per replacing node, so a bitmap shown by two nodes appears twice.
        Braretix.Shared.Runtime.CustomizablePropertyManager.DisposeImages(backup.ToArray())
      End If

    End If
  End Sub

  ''' <summary>
  ''' Returns the nearest control, from value up through its parents, that has an "Images"
  ''' customizable property, stopping at form. For a tree inside a panel on a form, it checks the
  ''' tree, then the panel, then the form, then returns Nothing.
  ''' </summary>
  Private Function FindOwner(ByVal value As Control, ByVal form As Form) As Control

    Dim control As Control = Nothing
    If Braretix.Shared.Runtime.CustomizablePropertyManager.Exists(value.GetType(), "Images") Then
      control = value
    ElseIf value.Parent IsNot Nothing AndAlso value IsNot form Then
      control = FindOwner(value.Parent, form)
    Else
      control = Nothing
    End If

    Return control

  End Function


  ''' <summary>
  ''' Nodes whose key is not a property of the type keep their images, but their children are still
  ''' visited.
  ''' </summary>
  Private Sub SetNodeImagesByNodeKey(ByVal items As Infragistics.Win.UltraWinTree.TreeNodesCollection, ByVal backup As List(Of Bitmap), ByVal type As Type)
    For Each node As Infragistics.Win.UltraWinTree.UltraTreeNode In items
      If Braretix.Shared.Runtime.CustomizablePropertyManager.Exists(type, node.Key) Then

        Dim image As Bitmap = CType(Braretix.Shared.Runtime.CustomizablePropertyManager.GetPropertyValue(type, node.Key), Bitmap)
        Dim previousImage As Bitmap = Nothing

        ' The previous image is taken from the left images first, then from the appearance image.
        ' Both places are cleared before the new image is added as the only left image.
        If node.LeftImages.Count > 0 AndAlso TypeOf node.LeftImages(0) Is Bitmap Then
          previousImage = CType(node.LeftImages(0), Bitmap)
        End If
        node.LeftImages.Clear()
        If previousImage Is Nothing AndAlso node.Override.NodeAppearance.Image IsNot Nothing Then
          previousImage = TryCast(node.Override.NodeAppearance.Image, Bitmap)
        End If
        node.Override.NodeAppearance.Image = Nothing

        ' A bitmap applied again to the same node is not queued for disposal, since the node shows
        ' it again.
        If previousImage Is image Then
          previousImage = Nothing
        End If

        node.LeftImages.Add(image)

        If previousImage IsNot Nothing Then
          backup.Add(previousImage)
        End If
      End If

      If node.Nodes.Count > 0 Then
        SetNodeImagesByNodeKey(node.Nodes, backup, type)
      End If
    Next
  End Sub

#End Region

End Class
